''' <summary>
''' The control edits a LogType flag set through five check boxes. On Load, each box is ticked when
''' its flag is present in the value stored through the LogType property. On Leave and on every
''' check box click, the value is rebuilt from None by OR-ing the flag of each ticked box, so
''' reading LogType afterwards reflects the boxes. For example, with only Card and Door ticked, the
''' property holds Card Or Door. Setting LogType after Load does not update the boxes.
''' </summary>
Public Class CtrlLogTypeEditor
    Private mLogType As LogType

    Public Property LogType() As LogType
        Get
            Return mLogType
        End Get
        Set(ByVal value As LogType)
            mLogType = value
        End Set
    End Property

    Private Sub CtrlLogTypeEditor_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Leave, CheckLogSystem.Click, CheckLogCard.Click, CheckLogKey.Click, CheckLogDoor.Click, CheckLogOther.Click
        mLogType = DortaRex.LogType.None
        If Me.CheckLogSystem.Checked = True Then
            mLogType = mLogType Or DortaRex.LogType.System
        End If
        If Me.CheckLogCard.Checked = True Then
            mLogType = mLogType Or DortaRex.LogType.Card
        End If
        If Me.CheckLogKey.Checked = True Then
            mLogType = mLogType Or DortaRex.LogType.Key
        End If
        If Me.CheckLogDoor.Checked = True Then
            mLogType = mLogType Or DortaRex.LogType.Door
        End If
        If Me.CheckLogOther.Checked = True Then
            mLogType = mLogType Or DortaRex.LogType.Other
        End If
    End Sub

    Private Sub CtrlLogTypeEditor_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Me.CheckLogSystem.Checked = ((mLogType And DortaRex.LogType.System) <> 0)
        Me.CheckLogCard.Checked = ((mLogType And DortaRex.LogType.Card) <> 0)
        Me.CheckLogDoor.Checked = ((mLogType And DortaRex.LogType.Door) <> 0)
        Me.CheckLogKey.Checked = ((mLogType And DortaRex.LogType.Key) <> 0)
        Me.CheckLogOther.Checked = ((mLogType And DortaRex.LogType.Other) <> 0)
    End Sub
End Class
