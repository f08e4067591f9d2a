Imports System.Web.Script.Serialization
Imports Xunit

Public Class AppleTrailerJSONTests
    ''' <summary>
    ''' Turns single quotes into double quotes so the test JSON can be written inline without
    ''' doubled VB quotes, so test values cannot contain an apostrophe.
    ''' </summary>
    Private Shared Function Read(json As String) As AppleTrailerQuery
        Return New JavaScriptSerializer().Deserialize(Of AppleTrailerQuery)(json.Replace("'", """"))
    End Function

    <Fact>
    Public Sub ReadsResultsAndTrailersInOrder()
        ' The first result fills every string member, and the second sets only title, genre,
        ' actors and trailers; the asserts check that arrays keep the order given in the JSON.
        Dim results = Read("{'results':[{'title':'A','studio':'S','releasedate':'R','location':'L','poster':'P','moviesite':'M','urltype':'U'," &
            "'director':'D','rating':'G','genre':['g1','g2'],'actors':['a1','a2'],'trailers':[{'type':'t2','postdate':'p2','hd':true}," &
            "{'type':'t1','exclusive':true}]},{'title':'B','genre':['g3'],'actors':['a3'],'trailers':[{'type':'t3'},{'type':'t4'}]}]}").results
        Dim a = results(0)
        Assert.Equal({"A", "S", "R", "L", "P", "M", "U", "D", "G"},
                     {a.title, a.studio, a.releasedate, a.location, a.poster, a.moviesite, a.urltype, a.director, a.rating})
        Assert.Equal({"g1", "g2", "a1", "a2"}, a.genre.Concat(a.actors))
        Assert.Equal({"t2", "p2", "t1"}, {a.trailers(0).type, a.trailers(0).postdate, a.trailers(1).type})
        ' A boolean that is absent from the JSON stays False: the first trailer sets only hd and
        ' the second sets only exclusive.
        Assert.Equal({True, False, False, True}, {a.trailers(0).hd, a.trailers(0).exclusive, a.trailers(1).hd, a.trailers(1).exclusive})
        Dim b = results(1)
        Assert.Equal({"B", "g3", "a3", "t3", "t4"}, {b.title, b.genre(0), b.actors(0), b.trailers(0).type, b.trailers(1).type})
        Assert.Equal(2, results.Length)
    End Sub

    <Fact>
    Public Sub MissingMembersStayNothingOrFalse()
        ' An empty object leaves results Nothing, while an empty array gives a zero-length array,
        ' so callers must handle both cases.
        Assert.Null(Read("{}").results)
        Assert.Empty(Read("{'results':[]}").results)
        Dim r = Read("{'results':[{'trailers':[{'type':'t'}]},{'title':'T'}]}").results
        Assert.Null(r(1).genre)
        Assert.Null(r(1).actors)
        Assert.Null(r(1).trailers)
        ' Neither flag appears in the JSON, so both keep the default False and their Or is False.
        Assert.False(r(0).trailers(0).hd Or r(0).trailers(0).exclusive)
    End Sub
End Class
