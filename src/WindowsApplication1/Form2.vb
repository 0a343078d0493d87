' Dialog whose radio buttons choose the corridor length Form1 reads after the user confirms.
Namespace WindowsApplication1
Partial Public Class Form2
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Every offered length divides 240, so nodes line up with the goal at (240, 240). With no
    ''' button checked the getter returns 0.
    ''' </summary>
    Public ReadOnly Property RoadLength() As Integer
        Get
            If Me.RadioButton1.Checked Then
                Return 2
            ElseIf Me.RadioButton2.Checked Then
                Return 3
            ElseIf Me.RadioButton3.Checked Then
                Return 4
            ElseIf Me.RadioButton4.Checked Then
                Return 5
            ElseIf Me.RadioButton5.Checked Then
                Return 6
            ElseIf Me.RadioButton6.Checked Then
                Return 8
            ElseIf Me.RadioButton7.Checked Then
                Return 10
            End If
        End Get
    End Property

End Class
End Namespace
