''' <summary>
''' Holds a path given at construction along with its file-name part, taken once by
''' Path.GetFileName, and ToString returns only that name, so anything showing the object as text
''' shows the name without its folder.
''' </summary>
Public Class PictureInList
    Public ReadOnly Property filename As String
        Get
            Return m_filename
        End Get
    End Property
    Public ReadOnly Property fullname As String
        Get
            Return m_fullname
        End Get
    End Property
    Private m_filename As String
    Private m_fullname As String
    Public Sub New(fullpath As String)
        m_fullname = fullpath
        m_filename = System.IO.Path.GetFileName(fullpath)
    End Sub
    Public Overrides Function ToString() As String
        Return m_filename
    End Function
End Class
