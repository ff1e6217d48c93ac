''' <summary>
''' 二重起動防止: the first instance of the program holds a lock on a file in the temporary folder
''' for as long as it runs, so a later instance finds it taken.
''' </summary>
Public Class 二重起動防止
    Private Shared m_LockFile As System.IO.FileStream

    ''' <summary>True when another instance of the program is already running.</summary>
    Public Shared Function PrevInstance() As Boolean
        If m_LockFile IsNot Nothing Then Return False
        Dim path As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), GetType(二重起動防止).Assembly.GetName().Name & ".lock")
        Dim file As New System.IO.FileStream(path, System.IO.FileMode.OpenOrCreate, System.IO.FileAccess.ReadWrite, System.IO.FileShare.ReadWrite)
        Try
            file.Lock(0, 1)
        Catch ex As System.IO.IOException
            file.Dispose()
            Return True
        End Try
        m_LockFile = file
        Return False
    End Function
End Class
