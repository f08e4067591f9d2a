Imports System.IO
Imports System.Web.Script.Serialization

Module Program
    Sub Main(args As String())
        ' Deserializes the JSON file named by the first argument, matching JSON members to
        ' AppleTrailerQuery members by name; with no argument, args(0) throws.
        Dim query = New JavaScriptSerializer().Deserialize(Of AppleTrailerQuery)(File.ReadAllText(args(0)))
        ' A response with no results member leaves the array Nothing, not empty.
        If query.results Is Nothing Then
            Console.WriteLine("The response holds no results.")
            Return
        End If
        ' A shared empty array stands in for a missing genre or actors list, so String.Join prints
        ' nothing instead of receiving Nothing.
        Dim none = New String() {}
        For Each r In query.results
            Console.WriteLine("{0} ({1}), released {2}, directed by {3}", r.title, r.studio, r.releasedate, r.director)
            Console.WriteLine("  genres: " & String.Join(", ", If(r.genre, none)))
            Console.WriteLine("  actors: " & String.Join(", ", If(r.actors, none)))
            ' A missing trailers list likewise iterates an empty array and prints no trailer
            ' lines.
            For Each t In If(r.trailers, New AppleTrailerQuality() {})
                Console.WriteLine("  trailer: {0}, posted {1}, hd {2}, exclusive {3}", t.type, t.postdate, t.hd, t.exclusive)
            Next
        Next
    End Sub
End Module
