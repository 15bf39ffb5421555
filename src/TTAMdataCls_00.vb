Namespace TTAMdataCls_00
    <Serializable()> _
    Public Class cls_Case
        Public Options As New cls_Options
    End Class
    <Serializable()> _
    Public Class cls_Options
        Public Analysis As New cls_Analysis
    End Class
    <Serializable()> _
    Public Class cls_Analysis
        ''' <summary>
        ''' Seeds the FastRandom that decides which exits are available, so the same value gives the
        ''' same exits.
        ''' </summary>
        Public Iteration As Integer = 0
        ''' <summary>
        ''' Turns sample indexes and track values into seconds.
        ''' </summary>
        Public TimeStepSmk As Single = 1 'Time step (s)
        Public TimeEnd As Single = 600 'End of the run (s)
    End Class
End Namespace
