''' <summary>
''' Keeps the component and method being run, for error reports, and writes a trace of them to
''' SQLServerPrint2005.log beside the program while the options' Trace level asks for one.
''' </summary>
Friend Class clsTrace
    Private m_Context As String = ""
    Private m_Trace As Boolean

    Public Property Context() As String
        Get
            Return m_Context
        End Get
        Set(ByVal value As String)
            m_Context = value
            LogTrace(value)
        End Set
    End Property

    Public WriteOnly Property SetTrace() As Boolean
        Set(ByVal value As Boolean)
            m_Trace = value
        End Set
    End Property

    Public Sub SetContext(ByVal Component As String, ByVal Method As String, Optional ByVal Detail As String = "")
        m_Context = Component & "." & Method & If(Detail = "", "", ": " & Detail)
        LogTrace(m_Context)
    End Sub

    Public Sub LogTrace(ByVal Text As String)
        If Not m_Trace Then Exit Sub
        IO.File.AppendAllText(IO.Path.Combine(My.Application.Info.DirectoryPath, My.Application.Info.AssemblyName & ".log"), Now.ToString("s") & " " & Text & vbCrLf)
    End Sub
End Class
