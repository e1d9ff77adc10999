''' <summary>
''' Holds an identified set of target settings, objective and constraint lists, and objective value
''' lists. Its TIF and TCC setters parse a target string into a weight plus parallel lists of points
''' and target values. They append to whatever those lists already hold. The constructor sets only
''' the id, so each target list must be assigned before a setter adds to it.
''' </summary>
Public Class Mold
    '#region "Public Fields"
    Public Property id As String
    Public Property objectives As List(Of List(Of String))
    Public Property constraints As List(Of List(Of String))
    Public Obj_TIF As List(Of List(Of Single))
    Public obj_mean_a As List(Of Single)
    Public obj_sd_a As List(Of Single)

    Public Obj_TCC As List(Of List(Of Single))
    Public obj_mean_b As List(Of Single)
    Public obj_sd_b As List(Of Single)

    Public Property target_meanA_string As String
    Public Property target_sdA_string As String
    Public Property target_meanB_string As String
    Public Property target_sdB_string As String
    Public Property target_TCC_string As String
    Public Property target_TIF_string As String
    Public target_meanA As Single
    Public target_sdA As Single
    Public target_meanB As Single
    Public target_sdC As Single
    Public weight_meanA As Single
    Public weight_sdA As Single
    Public weight_meanB As Single
    Public weightsdB As Single

    Public weight_TIF As Single
    Public weight_TCC As Single
    Public target_TIF As List(Of Single)
    Public target_TIF_EP As List(Of Single)
    Public target_TCC As List(Of Single)
    Public target_TCC_EP As List(Of Single)

    Sub New(id As String)
        Me.id = id
    End Sub

    ''' <summary>
    ''' The objective type is trimmed of spaces and upper-cased before matching, so " mean_a "
    ''' selects the same case as "MEAN_A".
    ''' </summary>
    Public Sub AddObj(in_objtype As String, weight As Single, objValue As String)
        Select Case in_objtype.ToUpper.Trim(" ")
            Case "MEAN_A", "SD_A", "MEAN_B", "SD_B"

        End Select

    End Sub

    ''' <summary>
    ''' Splits at ';': the first field is the weight, and each later "point@value" field adds the
    ''' point to target_TIF_EP and the value to target_TIF at the same index, so both lists stay
    ''' aligned.
    ''' </summary>
    Public Sub SetTarget_TIF(in_target_string As String)
        target_TIF_string = in_target_string
        Dim listarray() As String = target_TIF_string.Split(";")
        Dim ind As Integer = 0
        For Each s As String In listarray
            If ind = 0 Then
                weight_TIF = s
            Else
                Dim tagvalue() As String = s.Split("@")
                target_TIF_EP.Add(tagvalue(0))
                target_TIF.Add(tagvalue(1))
            End If
            ind += 1
        Next
    End Sub

    ''' <summary>
    ''' Same parsing as SetTarget_TIF, into the TCC weight and lists.
    ''' </summary>
    Public Sub SetTarget_TCC(in_target_string As String)
        target_TCC_string = in_target_string
        Dim listarray() As String = target_TCC_string.Split(";")
        Dim ind As Integer = 0
        For Each s As String In listarray
            If ind = 0 Then
                weight_TCC = s
            Else
                Dim tagvalue() As String = s.Split("@")
                target_TCC_EP.Add(tagvalue(0))
                target_TCC.Add(tagvalue(1))
            End If
            ind += 1
        Next
    End Sub
End Class
