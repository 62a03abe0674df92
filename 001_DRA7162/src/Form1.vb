' On load, sends a fixed input through clsDraCalSet: input to setting, setting back to value, then
' setting to a voltage for column 4.
Imports System.Windows.Forms
Imports MyDraLibrary.clsDefine.enuOKNG
Imports MyDraLibrary.modUtility

Public Class Form1
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim valInp As Single = 900
        Dim valMultCoe As Single = 1
        Dim intRow As Integer = 1

        Dim intCol As Integer = 4
        Dim obj As New MyDraLibrary.clsDraCalSet
        Dim dblDraSet As Single

        dblDraSet = obj.GetDraCalSet(valInp, valMultCoe, intRow)
        valInp = obj.GetCalValue(dblDraSet, valMultCoe, intRow)
        obj.GetDraCalVoltFromDraCalSet(dblDraSet, intCol)

    End Sub

    ''' <summary>
    ''' Rounds to three decimals and drops the point, so 1.5 gives "1.500" and then 1500.
    ''' </summary>
    Function GetSenParam(sngPara As Single) As Integer
        Return Integer.Parse(sngPara.ToString("0.000").Replace(".", ""))

    End Function

End Class
