' Polls the four XInput player slots on a 30 ms dispatcher timer and shows each controller's state
' as a block of text. On each tick, one state is read per player index. StateToString turns it
' into aligned name/value lines through AppendLine. The result is written into the matching
' PlayerNData property of the view model taken from the window's DataContext. Polling starts as
' soon as the window is constructed and is switched off when it closes.
Imports GamepadControl.XInput
Imports DrateVo.Streams

Namespace Views.DebugGamepadStatesWindow
	Public Class DebugGamepadStatesWindow

		''' <summary>
		''' Not created here: it is whatever object the XAML placed in DataContext, so that object
		''' must be a DebugGamepadStatesWindowViewModel.
		''' </summary>
		Private WithEvents ViewModel As DebugGamepadStatesWindowViewModel

		''' <summary>
		''' Enabled in its initializer, so ticks begin without a separate Start call;
		''' DispatcherTimer raises Tick on the window's dispatcher thread, so the handler can touch
		''' the view model directly.
		''' </summary>
		Private WithEvents PollingTimer As New System.Windows.Threading.DispatcherTimer() With {
			.Interval = TimeSpan.FromMilliseconds(30),
			.IsEnabled = True
		}

		Public Sub New()
			Me.InitializeComponent()
			' Must follow InitializeComponent, which is where the XAML assigns DataContext; read
			' any earlier, it would still be Nothing and the first tick would fail.
			Me.ViewModel = Me.DataContext
		End Sub

		Private Sub PollingTimer_Tick(sender As Object, e As EventArgs) Handles PollingTimer.Tick
			' All four slots are re-read and re-formatted on every tick, whether or not anything
			' changed, and each setter receives the whole new text.
			Me.ViewModel.Player1Data = StateToString(XInput.Gamepad.GetState(XInput.PlayerIndex.One))
			Me.ViewModel.Player2Data = StateToString(XInput.Gamepad.GetState(XInput.PlayerIndex.Two))
			Me.ViewModel.Player3Data = StateToString(XInput.Gamepad.GetState(XInput.PlayerIndex.Three))
			Me.ViewModel.Player4Data = StateToString(XInput.Gamepad.GetState(XInput.PlayerIndex.Four))
		End Sub

		Private Shared Function StateToString(State As IGamepadState) As String
			Dim SB As New IndentStringBuilder()
			' The labels are padded to 24 characters so that the values line up in one column when
			' shown in a fixed-width font.
			AppendLine(SB, "IsConnected             ", State.IsConnected)
			AppendLine(SB, "PacketNumber            ", State.PacketNumber)
			AppendLine(SB, "Buttons.A               ", State.GetButtonIsDown(Button.A))
			AppendLine(SB, "Buttons.B               ", State.GetButtonIsDown(Button.B))
			AppendLine(SB, "Buttons.X               ", State.GetButtonIsDown(Button.X))
			AppendLine(SB, "Buttons.Y               ", State.GetButtonIsDown(Button.Y))
			AppendLine(SB, "Buttons.LeftShoulder    ", State.GetButtonIsDown(Button.LeftBumper))
			AppendLine(SB, "Buttons.RightShoulder   ", State.GetButtonIsDown(Button.RightBumper))
			AppendLine(SB, "Buttons.LeftStick       ", State.GetButtonIsDown(Button.LeftStickButton))
			AppendLine(SB, "Buttons.RightStick      ", State.GetButtonIsDown(Button.RightStickButton))
			AppendLine(SB, "Buttons.Start           ", State.GetButtonIsDown(Button.Start))
			AppendLine(SB, "Buttons.Back            ", State.GetButtonIsDown(Button.Back))
			AppendLine(SB, "DPad.Up                 ", State.GetButtonIsDown(Button.DPadUp))
			AppendLine(SB, "DPad.Down               ", State.GetButtonIsDown(Button.DPadDown))
			AppendLine(SB, "DPad.Left               ", State.GetButtonIsDown(Button.DPadLeft))
			AppendLine(SB, "DPad.Right              ", State.GetButtonIsDown(Button.DPadRight))
			' GetStickValue is called once per component, so X, Y and Length of one stick come
			' from three separate calls on the same state.
			AppendLine(SB, "ThumbSticks.Left.X      ", State.GetStickValue(Stick.Left).X)
			AppendLine(SB, "ThumbSticks.Left.Y      ", State.GetStickValue(Stick.Left).Y)
			AppendLine(SB, "ThumbSticks.Left.Length ", State.GetStickValue(Stick.Left).Length)
			AppendLine(SB, "ThumbSticks.Right.X     ", State.GetStickValue(Stick.Right).X)
			AppendLine(SB, "ThumbSticks.Right.Y     ", State.GetStickValue(Stick.Right).Y)
			AppendLine(SB, "ThumbSticks.Right.Length", State.GetStickValue(Stick.Right).Length)
			AppendLine(SB, "Triggers.Left           ", State.GetTriggerValue(XInput.Trigger.Left))
			AppendLine(SB, "Triggers.Right          ", State.GetTriggerValue(XInput.Trigger.Right))
			Return SB.ToString()
		End Function

		Private Shared Sub AppendLine(SB As IndentStringBuilder, Name As String, Value As Object)
			Dim ValueStr As String
			' Select Case compares the runtime Type, so only a boxed Boolean takes the checkbox
			' branch; packet numbers, stick components and trigger values all fall through to
			' ToString.
			Select Case Value.GetType()
				Case GetType(Boolean)
					ValueStr = If(CBool(Value), "[X]", "[ ]")
				Case Else
					ValueStr = Value.ToString()
			End Select
			' Name becomes part of the format string and the value fills {0}; for example, the
			' padded "Buttons.A" label with True gives the label, one space, then "[X]".
			SB.AppendLine(Name + " {0}", ValueStr)
		End Sub

		Protected Overrides Sub OnClosing(e As ComponentModel.CancelEventArgs)
			MyBase.OnClosing(e)
			' Stops polling once the window closes, so the timer no longer writes into the view
			' model.
			Me.PollingTimer.IsEnabled = False
		End Sub
	End Class

	Public Class DebugGamepadStatesWindowViewModel
		Inherits DrateVo.Wpf.ViewModelBase

		Public Property Player1LeftMotorVibration As Single = 0
		Public Property Player1RightMotorVibration As Single = 0
		''' <summary>
		''' Each PlayerNData setter passes the backing field, the new text and its own property name
		''' to ExtendedChangeIfDifferent.
		''' </summary>
		Public Property Player1Data As String
			Get
				Return _Player1Data
			End Get
			Set(value As String)
				ExtendedChangeIfDifferent(_Player1Data, value, "Player1Data")
			End Set
		End Property
		Private _Player1Data As String = ""

		Public Property Player2LeftMotorVibration As Single = 0
		Public Property Player2RightMotorVibration As Single = 0
		Public Property Player2Data As String
			Get
				Return _Player2Data
			End Get
			Set(value As String)
				ExtendedChangeIfDifferent(_Player2Data, value, "Player2Data")
			End Set
		End Property
		Private _Player2Data As String = ""

		Public Property Player3LeftMotorVibration As Single = 0
		Public Property Player3RightMotorVibration As Single = 0
		Public Property Player3Data As String
			Get
				Return _Player3Data
			End Get
			Set(value As String)
				ExtendedChangeIfDifferent(_Player3Data, value, "Player3Data")
			End Set
		End Property
		Private _Player3Data As String = ""

		Public Property Player4LeftMotorVibration As Single = 0
		Public Property Player4RightMotorVibration As Single = 0
		Public Property Player4Data As String
			Get
				Return _Player4Data
			End Get
			Set(value As String)
				ExtendedChangeIfDifferent(_Player4Data, value, "Player4Data")
			End Set
		End Property
		Private _Player4Data As String = ""

		Public Sub New()
			MyBase.New(True)
		End Sub
	End Class
End Namespace
