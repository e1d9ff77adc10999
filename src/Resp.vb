Public Class Resp
    Public Property itemID As String
    Public Property seq As Integer
    Public Property personID As String
    Public Property keyedResp As Integer
    ''' <summary>
    ''' The constructor does not set this array, so it stays Nothing.
    ''' </summary>
    Public personEstimates() As Double
    Public time As Single
    ''' <summary>
    ''' The constructor never sets rawResp; it stays Nothing.
    ''' </summary>
    Public rawResp As String
    Public note As String
    Public Sub New( _
            in_itemID As String, _
            in_seq As Integer, _
            in_personID As String, _
            in_keyedresp As String, _
            Optional in_time As Single = 0, _
            Optional in_note As String = "")
        itemID = in_itemID
        seq = in_seq
        personID = in_personID
        ' CInt turns the keyed text into an integer, rounding fractions half to even ("2.5" gives
        ' 2) and throwing InvalidCastException for non-numeric text.
        keyedResp = CInt(in_keyedresp)
        time = in_time
        note = in_note
    End Sub
End Class
