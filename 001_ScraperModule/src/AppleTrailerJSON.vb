' Defines plain data holders for a trailer query: AppleTrailerQuery wraps an array of
' AppleTrailerQueryResult, each of which describes one movie and carries an array of
' AppleTrailerQuality entries for its trailers. The types hold no logic, and each property only
' reads and writes its private field. The lower-case property names and the simple string, array
' and Boolean types suit filling these objects from JSON by property name, using the imported
' script serialization namespace. Callers move from results to trailers and must check for Nothing
' at each array level, because nothing here initializes the arrays.
Option Strict Off

Imports System
Imports System.Web.Script.Serialization


''' <summary>
''' Top-level container for a query response; results stays Nothing until it is assigned.
''' </summary>
Public Class AppleTrailerQuery
    Private m_results As AppleTrailerQueryResult()
    Public Property results() As AppleTrailerQueryResult()
        Get
            Return Me.m_results
        End Get
        Set(ByVal value As AppleTrailerQueryResult())
            Me.m_results = value
        End Set
    End Property
End Class


''' <summary>
''' Describes one movie in a query response, with flat text fields, list fields and its trailers.
''' </summary>
Public Class AppleTrailerQueryResult
    ''' <summary>
    ''' Dates stay as raw strings, so no parsing or format check happens here and comparisons must
    ''' parse them first.
    ''' </summary>
    Private m_releasedate As String
    Private m_location As String
    Private _title As String
    Private _studio As String
    Private _poster As String
    Private _moviesite As String
    Private _urltype As String
    Private _director As String
    Private _rating As String
    ''' <summary>
    ''' Genre and actor lists are arrays that start as Nothing, so an empty or absent list must be
    ''' told apart from a null one before indexing.
    ''' </summary>
    Private _genre As String()
    Private _actors As String()
    ''' <summary>
    ''' Trailers for this movie, one entry per variant; the array starts as Nothing and there is no
    ''' rule on its order.
    ''' </summary>
    Private m_trailers As AppleTrailerQuality()
    Public Property releasedate() As String
        Get
            Return Me.m_releasedate
        End Get
        Set(ByVal value As String)
            Me.m_releasedate = value
        End Set
    End Property
    Public Property location() As String
        Get
            Return Me.m_location
        End Get
        Set(ByVal value As String)
            Me.m_location = value
        End Set
    End Property
    Public Property title() As String
        Get
            Return Me._title
        End Get
        Set(ByVal value As String)
            Me._title = value
        End Set
    End Property
    Public Property studio() As String
        Get
            Return Me._studio
        End Get
        Set(ByVal value As String)
            Me._studio = value
        End Set
    End Property
    Public Property poster() As String
        Get
            Return Me._poster
        End Get
        Set(ByVal value As String)
            Me._poster = value
        End Set
    End Property
    Public Property moviesite() As String
        Get
            Return Me._moviesite
        End Get
        Set(ByVal value As String)
            Me._moviesite = value
        End Set
    End Property
    Public Property urltype() As String
        Get
            Return Me._urltype
        End Get
        Set(ByVal value As String)
            Me._urltype = value
        End Set
    End Property
    Public Property director() As String
        Get
            Return Me._director
        End Get
        Set(ByVal value As String)
            Me._director = value
        End Set
    End Property
    Public Property rating() As String
        Get
            Return Me._rating
        End Get
        Set(ByVal value As String)
            Me._rating = value
        End Set
    End Property
    Public Property genre() As String()
        Get
            Return Me._genre
        End Get
        Set(ByVal value As String())
            Me._genre = value
        End Set
    End Property
    Public Property actors() As String()
        Get
            Return Me._actors
        End Get
        Set(ByVal value As String())
            Me._actors = value
        End Set
    End Property
    Public Property trailers() As AppleTrailerQuality()
        Get
            Return Me.m_trailers
        End Get
        Set(ByVal value As AppleTrailerQuality())
            Me.m_trailers = value
        End Set
    End Property
End Class


''' <summary>
''' Describes a single trailer variant by its type, post date and two flags.
''' </summary>
Public Class AppleTrailerQuality
    Private _type As String
    Private _postdate As String
    ''' <summary>
    ''' Both flags are Boolean value types, so they read False until set and cannot tell an unset
    ''' value from an explicit False.
    ''' </summary>
    Private _exclusive As Boolean
    Private _hd As Boolean

    Public Property type() As String
        Get
            Return Me._type
        End Get
        Set(ByVal value As String)
            Me._type = value
        End Set
    End Property

    Public Property postdate() As String
        Get
            Return Me._postdate
        End Get
        Set(ByVal value As String)
            Me._postdate = value
        End Set
    End Property

    Public Property exclusive() As Boolean
        Get
            Return Me._exclusive
        End Get
        Set(ByVal value As Boolean)
            Me._exclusive = value
        End Set
    End Property

    Public Property hd() As Boolean
        Get
            Return Me._hd
        End Get
        Set(ByVal value As Boolean)
            Me._hd = value
        End Set
    End Property

End Class
