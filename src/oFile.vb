' Holds a file's folder, base name and extension as separate strings and rebuilds the full name
' from them. The path-taking constructor splits a full name into these three parts, while the
' empty constructor leaves them for the caller to set through the properties.
Option Explicit On
Option Strict On
Public Class oFile
    Private m_FileName As String
    Private m_Path As String
    Private m_Exten As String
    Property FileName() As String
        Get
            Return m_FileName
        End Get
        Set(ByVal value As String)
            m_FileName = value
        End Set
    End Property
    Property Path() As String
        Get
            Return m_Path
        End Get
        Set(ByVal value As String)
            m_Path = value
        End Set
    End Property
    Property Exten() As String
        Get
            Return m_Exten
        End Get
        Set(ByVal value As String)
            m_Exten = value
        End Set
    End Property

    ''' <summary>
    ''' Joins the parts with a backslash and a dot, so the path should not end in a backslash and
    ''' the extension should not start with a dot.
    ''' </summary>
    Public ReadOnly Property FullFileName() As String
        Get
            Return m_Path & "\" & m_FileName & "." & m_Exten
        End Get
    End Property

    Sub New()

    End Sub
    ''' <summary>
    ''' For example, "C:\data\report.txt" gives path "C:\data", name "report" and extension "txt".
    ''' </summary>
    Sub New(ByVal thisFullFileName As String)
        Dim strFileNameAndExten As String
        Dim strs() As String
        Dim strFileAndExtens() As String
        ' The last backslash-separated piece is the name with its extension, and the path is what
        ' remains once that piece is removed.
        strs = Split(thisFullFileName, "\")
        strFileNameAndExten = strs(strs.Length - 1)
        strFileAndExtens = Split(strFileNameAndExten, ".")
        ' The extension is the piece after the last dot; a file name with no dot has none.
        m_Exten = If(strFileAndExtens.Length > 1, strFileAndExtens(strFileAndExtens.Length - 1), "")
        m_FileName = Replace(strFileNameAndExten, "." & m_Exten, "")
        m_Path = Replace(thisFullFileName, "\" & strFileNameAndExten, "")
    End Sub

End Class
