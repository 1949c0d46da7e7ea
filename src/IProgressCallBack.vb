''' <summary>
''' Progress and log calls from the workers (UpdateCon, ShellOp, Updater) to the window that shows
''' them; IsAborted tells a worker to stop at its next check.
''' </summary>
Public Interface IProgressCallBack
    Sub Begin()
    Sub Begin(ByVal min As Integer, ByVal max As Integer)
    Sub LogText(ByVal value As String, ByVal bold As Boolean)
    Sub SetResult(ByVal result As Boolean, ByVal lasterror As String, ByVal noncrit As Boolean)
    Sub StepTo(ByVal value As Integer)
    Sub Increment(ByVal value As Integer)
    Sub TheEnd()
    Sub LogTextSilent(ByVal value As String)
    Function IsAborted() As Boolean
End Interface
