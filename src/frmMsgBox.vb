' Shows a modal message box with up to three buttons, an optional system icon and a prompt sized
' to fit its text. ShowBox must run before the form is shown: it takes button labels and result
' tags from the low three style bits, applies caption overrides from the params object, measures
' the prompt, and lays out the icon, prompt, check box and button row. It stores the style, with
' any icon bit it added, in mButtons and the icon position in iconTop for Paint to use. Activated
' then focuses the default button picked by the &H300 style bits, and Enter in the prompt text
' boxes moves focus back to that button. Option Compare Text makes every string comparison in the
' file case-insensitive, including the mnemonic matching in the form's KeyPress handler.
Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' Message box form: ShowBox sets up the buttons, prompt and size without showing the form, and
''' the pressed button's result is left in Clicked when it ends the modal form through its
''' DialogResult, which hides the form rather than disposing it.
''' </summary>
Friend Class frmMsgBox
	Inherits Mellaria.SAF.SAFCompNET.SAFIForm
	
	''' <summary>
	''' Result of the last button pressed, taken from that button's Tag; Load resets it to 0, so it
	''' stays 0 if the form closes without a button handler running.
	''' </summary>
	Public Clicked As Mellaria.SAF.SAFTypeLibNET.SAFMsgBoxResult
	Public DontDisplay As Boolean
	
	''' <summary>
	''' Style flags: the low three bits pick the button set, &amp;HF0 holds the icon and &amp;H300
	''' the default button; ShowBox saves it again after it may have added an icon bit.
	''' </summary>
	Private mButtons As Mellaria.SAF.SAFTypeLibNET.SAFMsgBoxStyle
	
	''' <summary>
	''' One-based position of cmdHelp in the button row, with 0 meaning it is not placed; Activated
	''' compares it with the default-button bits.
	''' </summary>
	Private mHelpPos As Integer
	
	Private showDNDisplay As Boolean
	''' <summary>
	''' Vertical pixel position of the icon, set by ShowBox and read by Paint; the icon's left edge
	''' is always c_whiteSpace.
	''' </summary>
	Private iconTop As Integer
	''' <summary>
	''' Set by ShowBox only when room was left for an icon, so Paint draws nothing before ShowBox
	''' has run.
	''' </summary>
	Private ShowIco As Boolean
	
	''' <summary>
	''' Name of the button that Enter in either prompt text box should focus; a name that matches no
	''' case in those handlers does nothing.
	''' </summary>
	Private mDefaultButton As String = ""
	
	''' <summary>
	''' Stays False while InitializeComponent runs, so the check box handler ignores state changes
	''' made by the designer code.
	''' </summary>
	Private isInitialized As Boolean
	
	Private mParams As Mellaria.SAF.SAFParamsTypeLib.ISAFParams
	
	''' <summary>
	''' Masks bits 4 to 7 of the style, which hold the icon choice that ShowIconEx maps to a system
	''' icon.
	''' </summary>
	Public Const MB_ICONMASK As Integer = &HF0s
	
	Private ShowReport As Boolean
	
	''' <summary>
	''' Layout sizes in pixels: fixed button size and gap, the margin used around and between every
	''' block, and the largest prompt area before the prompt is clipped.
	''' </summary>
	Private Const c_btnWidth As Integer = 85
	Private Const c_btnHeight As Integer = 27
	Private Const c_btnSpacing As Integer = 6
	Private Const c_whiteSpace As Integer = 14
	Private Const c_maxLWidth As Integer = 500
	Private Const c_maxLHeight As Integer = 400
	
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
		' Set only after the designer has built the controls, which turns on the check box
		' handler.
		isInitialized = True
	End Sub
	
	''' <summary>
	''' Maps the icon bits of a style to a system icon: 16 Hand, 32 Question, 48 Exclamation, 64
	''' Information; any other value, including no icon bits, gives Nothing.
	''' </summary>
	Private Shared Function ShowIconEx(ByVal whatIcon As Mellaria.SAF.SAFTypeLibNET.SAFMsgBoxStyle) As System.Drawing.Icon
		Dim retValue As System.Drawing.Icon
		' Only the masked bits count, so a style of 36 (Yes/No plus 32) gives the Question icon.
		Select Case whatIcon And MB_ICONMASK
			Case 16 '2002
				retValue = System.Drawing.SystemIcons.Hand
			Case 64 '2002
				retValue = System.Drawing.SystemIcons.Information
			Case 32 '2002
				retValue = System.Drawing.SystemIcons.Question
			Case 48 '2002
				retValue = System.Drawing.SystemIcons.Exclamation
			Case Else
				Return Nothing
		End Select
		Return retValue
	End Function
	
       ''' <summary>
       ''' Writes the check box state to the "DontDisplay" parameter as a Boolean, but only after
       ''' construction and only once ShowBox has supplied a params object.
       ''' </summary>
       Private Sub chkDontDisplay_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkDontDisplay.CheckStateChanged
           If isInitialized Then
               If Not mParams Is Nothing Then
                   Mellaria.SAF.ServFunctions.SAFServFunctions.ParamsValue(mParams, "DontDisplay") = chkDontDisplay.CheckState = System.Windows.Forms.CheckState.Checked
               End If
           End If
           
       End Sub
	
       Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
           ' The button's result comes from the Tag set by ShowBox, so Cancel returns Ignore in an
           ' Abort/Retry/Ignore box.
           Clicked = CType(cmdCancel.Tag, Mellaria.SAF.SAFTypeLibNET.SAFMsgBoxResult)
           ' Ending through DialogResult hides rather than disposes the form, leaving Clicked
           ' available to the caller.
           Me.DialogResult = CType(Clicked, System.Windows.Forms.DialogResult)
       End Sub

       Private Sub cmdNo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNo.Click
           Clicked = CType(cmdNo.Tag, Mellaria.SAF.SAFTypeLibNET.SAFMsgBoxResult)

           Me.DialogResult = CType(Clicked, System.Windows.Forms.DialogResult)
       End Sub

       Private Sub cmdYes_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdYes.Click
           Clicked = CType(cmdYes.Tag, Mellaria.SAF.SAFTypeLibNET.SAFMsgBoxResult)
           Me.DialogResult = CType(Clicked, System.Windows.Forms.DialogResult)
       End Sub

       ''' <summary>
       ''' Picks the default button from bits &amp;H300 of the style (first, second, third or fourth
       ''' button) and records its name for the prompt text boxes' Enter handlers.
       ''' </summary>
       Private Sub frmMsgBox_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
           'Set default button and focus
           On Error Resume Next

           ' With no default bits only the name is recorded, and no button is focused here.
           If (mButtons And &H300) = &H0 Then
               ' Retry/Cancel hides cmdYes, so its first button is cmdNo.
               mDefaultButton = If((mButtons And &H7) = &H5, "cmdNo", "cmdYes")
           ElseIf (mButtons And &H300) = &H100 Then
               ' In the second-button case, cmdHelp wins when it sits in position 2, and the
               ' method ends before the button-set checks.
               If mHelpPos = 2 Then
                   cmdHelp.Select()
                   mDefaultButton = "cmdHelp"
                   Exit Sub
               Else
                   ' Otherwise the second visible button depends on the button set: cmdNo for
                   ' Abort/Retry/Ignore, Yes/No/Cancel and Yes/No, cmdCancel for OK/Cancel and
                   ' Retry/Cancel.
                   Select Case (mButtons And &H7)
                       Case &H2, &H3, &H4
                           '-It's an Abort/Retry/Ignore, Yes/No/Cancel or Yes/No Dialog
                           cmdNo.Select()
                           mDefaultButton = "cmdNo"
                       Case &H1, &H5
                           '-It's an OK/Cancel or Retry/Cancel dialog
                           cmdCancel.Select()
                           mDefaultButton = "cmdCancel"
                   End Select
               End If
           ElseIf (mButtons And &H300) = &H200 Then
               If mHelpPos = 3 Then
                   cmdHelp.Select()
                   mDefaultButton = "cmdHelp"
                   Exit Sub
               Else
                   ' A third button exists only for the three-button sets, and in both of them
                   ' cmdCancel is third.
                   Select Case (mButtons And &H7)
                       Case &H2, &H3
                           '-It's an Abort/Retry/Ignore or a Yes/No/Cancel dialog
                           cmdCancel.Select()
                           mDefaultButton = "cmdCancel"
                   End Select
               End If
           ElseIf (mButtons And &H300) = &H300 Then
               ' The fourth position can only be cmdHelp, so nothing else is focused here.
               If mHelpPos = 4 Then
                   cmdHelp.Select()
                   mDefaultButton = "cmdHelp"
               End If
           End If
       End Sub

	''' <summary>
	''' Gives buttons keyboard mnemonics: a typed character that matches the character after the
	''' first "&amp;" in a visible cmd button's text acts as a press of that button.
	''' </summary>
	Private Sub frmMsgBox_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
		Dim KeyAscii As Integer = AscW(eventArgs.KeyChar)
		On Error GoTo L0
		
		Dim ctl As Control
		Dim tLoc As Integer
		
		For	Each ctl In Controls
			' Both tests are case-insensitive under Option Compare Text, so with text "&Yes"
			' pressing "y" or "Y" matches.
			If VB.Left(ctl.Name, 3) = "cmd" Then
				If ctl.Visible Then
					tLoc = InStr(ctl.Text, "&")
					If tLoc > 0 Then
						If Mid(ctl.Text, tLoc + 1, 1) = ChrW(KeyAscii) Then
                               Clicked = CType(ctl.Tag, Mellaria.SAF.SAFTypeLibNET.SAFMsgBoxResult)
							' A Tag of -1 stores -1 in Clicked but does not end the form.
							If Clicked <> -1 Then
								Me.DialogResult = CType(Clicked, System.Windows.Forms.DialogResult)
							End If
							' Only the first matching button in the Controls order acts.
							Exit For
						End If
					End If
				End If
			End If
		Next ctl
		
' Reached after the loop or on any error; the key is written back unchanged, and it is marked
' handled only when the typed character was code 0.
L0: 
		eventArgs.KeyChar = ChrW(KeyAscii)
		If KeyAscii = 0 Then
			eventArgs.Handled = True
		End If
	End Sub
	
       ''' <summary>
       ''' Errors are skipped so a failed colour conversion does not stop the form from loading.
       ''' </summary>
       Private Sub frmMsgBox_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
           On Error Resume Next

           ' A nonzero shared background colour is treated as an OLE colour and applied to the
           ' form and both prompt text boxes; 0 keeps the designer colours.
           If Mellaria.SAF.SAFCompNET.SAFFormBase.BackgroundColor Then
               Me.BackColor = System.Drawing.ColorTranslator.FromOle(Mellaria.SAF.SAFCompNET.SAFFormBase.BackgroundColor)
               txtPrompt.BackColor = System.Drawing.ColorTranslator.FromOle(Mellaria.SAF.SAFCompNET.SAFFormBase.BackgroundColor)
               txtPromptS.BackColor = System.Drawing.ColorTranslator.FromOle(Mellaria.SAF.SAFCompNET.SAFFormBase.BackgroundColor)
           End If
           Clicked = CType(0, Mellaria.SAF.SAFTypeLibNET.SAFMsgBoxResult)
       End Sub
	
       ''' <summary>
       ''' Draws the icon itself instead of using a control, at the left margin and the top that
       ''' ShowBox worked out.
       ''' </summary>
       Private Sub frmMsgBox_Paint(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
           If ShowIco Then
               ' Uses mButtons, which holds the style after ShowBox added any default icon bit, so
               ' an OK box given no icon shows Information.
               eventArgs.Graphics.DrawIcon(ShowIconEx(mButtons), c_whiteSpace, iconTop)
           End If
       End Sub

       ''' <summary>
       ''' Sets up the whole form for one message without showing it; the caller shows it afterwards
       ''' and reads Clicked.
       ''' </summary>
       Friend Sub ShowBox(ByVal Prompt As String, Optional ByVal Buttons As Mellaria.SAF.SAFTypeLibNET.SAFMsgBoxStyle = 0 _
           , Optional ByVal Title As String = "", Optional ByVal Helpfile As String = "" _
           , Optional ByVal Context As Integer = 0, Optional ByVal Params As Mellaria.SAF.SAFParamsTypeLib.ISAFParams = Nothing)

           Dim hasIcon As Boolean
           Dim yesPos As Integer
           Dim noPos As Integer

           Dim sReportString As String = ""
           Dim tValign As Integer
           Dim ShowReport As Boolean

           mButtons = Buttons

           ' Any of bits 4 to 7 set means an icon was requested.
           hasIcon = ((Buttons And MB_ICONMASK) <> 0)

           mParams = Params

           Dim btnWidth As Integer = c_btnWidth
           Dim btnHeight As Integer = c_btnHeight

           Dim btnSpace As Integer = c_btnSpacing
           Dim whiteSpace As Integer = c_whiteSpace

           Dim btnRowWidth As Integer
           Dim iOffset As Integer
           Dim tOffset As Integer

           Dim ctlsNum As Integer
           Dim cancelPos As Integer

           Dim btnRowLeft As Integer

           Dim viewPortWidth As Integer
           Dim viewPortHeight As Integer
           Dim viewPortSize As System.Drawing.Size

           ' The low three bits pick the button set; cmdYes, cmdNo and cmdCancel are relabelled
           ' and tagged with the result each returns.
           Select Case (Buttons And &H7)
               ' Values 6 and 7 are not a known set and fall back to a single OK button.
               Case 0, 6, 7
                   ctlsNum = 1 'OK
                   cmdYes.Visible = True
                   cmdYes.Text = UIStrings.SStr(UIStrings.safStrings.strmboxOK)
                   cmdYes.Tag = MsgBoxResult.Ok
                   cmdNo.Visible = False
                   cmdCancel.Visible = False

                   yesPos = 1
                   ' A plain OK box with no icon gets the Information icon (bit 64).
                   If (hasIcon = False) Then
                       Buttons = CType(Buttons Or 64, Mellaria.SAF.SAFTypeLibNET.SAFMsgBoxStyle)
                       hasIcon = True
                   End If
                   mDefaultButton = "cmdYes"
                   ' Escape presses OK here, since it is the only button.
                   Me.CancelButton = cmdYes
               Case 1
                   ctlsNum = 2 'OK, Cancel
                   cmdYes.Visible = True
                   cmdYes.Text = UIStrings.SStr(UIStrings.safStrings.strmboxOK)
                   cmdYes.Tag = MsgBoxResult.Ok
                   cmdNo.Visible = False
                   cmdCancel.Visible = True
                   Me.CancelButton = cmdCancel
                   cmdCancel.Text = UIStrings.SStr(UIStrings.safStrings.strmboxCancel)
                   cmdCancel.Tag = MsgBoxResult.Cancel

                   yesPos = 1
                   cancelPos = 2
                   mDefaultButton = "cmdYes"
               Case 2
                   ctlsNum = 3 'Abort/Retry/Ignore
                   cmdYes.Visible = True
                   cmdYes.Text = UIStrings.SStr(UIStrings.safStrings.strmboxAbort)
                   cmdYes.Tag = MsgBoxResult.Abort
                   cmdNo.Visible = True
                   cmdNo.Text = UIStrings.SStr(UIStrings.safStrings.strmboxRetry)
                   cmdNo.Tag = MsgBoxResult.Retry
                   cmdCancel.Visible = True
                   cmdCancel.Text = UIStrings.SStr(UIStrings.safStrings.strmboxIgnore)
                   cmdCancel.Tag = MsgBoxResult.Ignore

                   ' yesPos, noPos, cancelPos and mHelpPos are 1-based positions for
                   ' cmdYes, cmdNo, cmdCancel and cmdHelp; 0 leaves that button unplaced.
                   yesPos = 1
                   noPos = 2
                   cancelPos = 3
               Case 3
                   ctlsNum = 3 '"Yes", "No", "Cancel"
                   cmdYes.Visible = True
                   cmdYes.Text = UIStrings.SStr(UIStrings.safStrings.strmboxYes)
                   cmdYes.Tag = MsgBoxResult.Yes
                   cmdNo.Visible = True
                   cmdNo.Text = UIStrings.SStr(UIStrings.safStrings.strmboxNo)
                   cmdNo.Tag = MsgBoxResult.No
                   cmdCancel.Visible = True
                   Me.CancelButton = cmdCancel
                   cmdCancel.Text = UIStrings.SStr(UIStrings.safStrings.strmboxCancel)
                   cmdCancel.Tag = MsgBoxResult.Cancel

                   yesPos = 1
                   noPos = 2
                   cancelPos = 3
               Case 4
                   ctlsNum = 2 '"Yes", "No"
                   cmdYes.Visible = True
                   cmdYes.Text = UIStrings.SStr(UIStrings.safStrings.strmboxYes)
                   cmdYes.Tag = MsgBoxResult.Yes
                   cmdNo.Visible = True
                   cmdNo.Text = UIStrings.SStr(UIStrings.safStrings.strmboxNo)
                   cmdNo.Tag = MsgBoxResult.No
                   cmdCancel.Visible = False
                   Me.CancelButton = cmdCancel
                   yesPos = 1
                   noPos = 2

                   ' A Yes/No box with no icon gets the Question icon (bit 32), which also makes
                   ' it use lblPrompt below.
                   If hasIcon = False Then
                       Buttons = CType(Buttons Or 32, Mellaria.SAF.SAFTypeLibNET.SAFMsgBoxStyle)
                       hasIcon = True
                   End If
               Case 5
                   ctlsNum = 2 '"Retry", "Cancel"
                   ' Retry/Cancel uses cmdNo and cmdCancel only, so cmdNo takes the first
                   ' position.
                   cmdYes.Visible = False
                   cmdNo.Visible = True
                   cmdNo.Text = UIStrings.SStr(UIStrings.safStrings.strmboxRetry)
                   cmdNo.Tag = MsgBoxResult.Retry
                   cmdCancel.Visible = True
                   Me.CancelButton = cmdCancel
                   cmdCancel.Text = UIStrings.SStr(UIStrings.safStrings.strmboxCancel)
                   cmdCancel.Tag = MsgBoxResult.Cancel

                   noPos = 1
                   cancelPos = 2
           End Select

           ' Params can turn on the check box and replace any button caption; an empty caption
           ' keeps the default text.
           If Not (mParams Is Nothing) Then
               showDNDisplay = ServFunctions.SAFServFunctions.ParamsValue(mParams, "ShowDontDisplay")
               If showDNDisplay Then
                   chkDontDisplay.Text = UIStrings.SStr(UIStrings.safStrings.strmboxDontDisplay)
               End If
               If mParams.Exists("chkDontDisplay") Then
                   If Convert.ToString(ServFunctions.SAFServFunctions.ParamsValue(mParams, "chkDontDisplay", "Caption")) <> "" Then
                       chkDontDisplay.Text = Convert.ToString(ServFunctions.SAFServFunctions.ParamsValue(mParams, "chkDontDisplay", "Caption"))
                   End If
               End If
               If mParams.Exists("cmdYes") Then
                   If Convert.ToString(ServFunctions.SAFServFunctions.ParamsValue(mParams, "cmdYes", "Caption")) <> "" Then
                       cmdYes.Text = Convert.ToString(ServFunctions.SAFServFunctions.ParamsValue(mParams, "cmdYes", "Caption"))
                   End If
               End If
               If mParams.Exists("cmdNo") Then
                   If Convert.ToString(ServFunctions.SAFServFunctions.ParamsValue(mParams, "cmdNo", "Caption")) <> "" Then
                       cmdNo.Text = Convert.ToString(ServFunctions.SAFServFunctions.ParamsValue(mParams, "cmdNo", "Caption"))
                   End If
               End If
               If mParams.Exists("cmdCancel") Then
                   If Convert.ToString(ServFunctions.SAFServFunctions.ParamsValue(mParams, "cmdCancel", "Caption")) <> "" Then
                       cmdCancel.Text = Convert.ToString(ServFunctions.SAFServFunctions.ParamsValue(mParams, "cmdCancel", "Caption"))
                   End If
               End If
               If mParams.Exists("cmdHelp") Then
                   If Convert.ToString(ServFunctions.SAFServFunctions.ParamsValue(mParams, "cmdHelp", "Caption")) <> "" Then
                       cmdHelp.Text = Convert.ToString(ServFunctions.SAFServFunctions.ParamsValue(mParams, "cmdHelp", "Caption"))
                   End If
               End If
               ' The "cmdOK" caption is applied after "cmdYes", so it wins when both are given.
               If mParams.Exists("cmdOK") Then
                   If Convert.ToString(ServFunctions.SAFServFunctions.ParamsValue(mParams, "cmdOK", "Caption")) <> "" Then
                       cmdYes.Text = Convert.ToString(ServFunctions.SAFServFunctions.ParamsValue(mParams, "cmdOK", "Caption"))
                   End If
               End If
           End If

           chkDontDisplay.Visible = showDNDisplay
           ' Total width of the visible buttons; three buttons give 3 * 85 + 2 * 6 = 267.
           btnRowWidth = (ctlsNum * btnWidth) + ((ctlsNum - 1) * btnSpace) 'space for the buttons

           ' The icon is 32 pixels square; the prompt moves right by the icon plus one margin (46)
           ' and must be at least 32 tall.
           If hasIcon Then
               iOffset = (32 + whiteSpace)
               tOffset = 32
           End If

           ' AutoSize lets lblPrompt report the natural width of the text, which decides how it is
           ' measured below.
           lblPrompt.AutoSize = True
           sReportString = Prompt
           ' Leading and trailing CR-LF pairs are removed so they add no blank lines to the box.
           Do While VB.Left(sReportString, 2) = vbCrLf
               sReportString = VB.Right(sReportString, Len(sReportString) - 2)
           Loop
           Do While VB.Right(sReportString, 2) = vbCrLf
               sReportString = VB.Left(sReportString, Len(sReportString) - 2)
           Loop
           ' A comma followed by no space or one space ends up with exactly one, so "a,b, c"
           ' becomes "a, b, c".
           sReportString = Replace(sReportString, ", ", ",")
           sReportString = Replace(sReportString, ",", ", ")
           lblPrompt.Text = sReportString
           txtPrompt.Text = sReportString
           txtPromptS.Text = sReportString
           ' Text wider than 500 pixels is wrapped to 500 with no height limit; shorter text is
           ' measured inside 500 by 400 with left and right padding.
           If lblPrompt.Width > c_maxLWidth Then
               viewPortSize = System.Windows.Forms.TextRenderer.MeasureText(sReportString, System.Drawing.SystemFonts.MessageBoxFont, New System.Drawing.Size(c_maxLWidth, 0), System.Windows.Forms.TextFormatFlags.TextBoxControl Or System.Windows.Forms.TextFormatFlags.WordBreak)
           Else
               Using measure As System.Drawing.Graphics = Me.CreateGraphics()
                   viewPortSize = System.Windows.Forms.TextRenderer.MeasureText(measure, sReportString, System.Drawing.SystemFonts.MessageBoxFont, New System.Drawing.Size(c_maxLWidth, c_maxLHeight), System.Windows.Forms.TextFormatFlags.TextBoxControl Or System.Windows.Forms.TextFormatFlags.WordBreak Or System.Windows.Forms.TextFormatFlags.LeftAndRightPadding)
               End Using
           End If
           lblPrompt.AutoSize = False
           lblPrompt.Width = viewPortSize.Width
           lblPrompt.Height = viewPortSize.Height
           txtPrompt.Width = lblPrompt.Width
           ' Taller text is clipped to 400 pixels and shown in txtPromptS instead of txtPrompt.
           If lblPrompt.Height > c_maxLHeight Then
               lblPrompt.Height = c_maxLHeight
               ShowReport = True
           End If
           viewPortWidth = iOffset + lblPrompt.Width
           ' The prompt block is as tall as the text or the icon, whichever is taller.
           viewPortHeight = If(lblPrompt.Height > tOffset, lblPrompt.Height, tOffset)
           ' btnRowLeft is the left edge that centres the button row. Text 300 wide with an icon
           ' gives 346; two buttons take 176, so 14 + (346 - 176) / 2 = 99.
           If viewPortWidth > btnRowWidth Then
               btnRowLeft = CInt(whiteSpace + ((viewPortWidth - btnRowWidth) / 2))
           Else
               btnRowLeft = whiteSpace
           End If
           ' The form is as wide as the wider of the prompt block and the button row, plus two
           ' margins and 6 pixels; a 346-wide prompt gives 380.
           Me.Width = If(viewPortWidth > btnRowWidth, viewPortWidth + (2 * whiteSpace), btnRowWidth + (2 * whiteSpace)) + 6
           ' Height adds the button row, three margins, the window frame and title bar (outer
           ' minus client height), and two more margins when the check box is shown.
           Me.Height = viewPortHeight + btnHeight + (3 * whiteSpace) + (Me.Height - Me.ClientRectangle.Height) + If(showDNDisplay, 2 * whiteSpace, 0)

           If VB.Len(Title) > 0 Then
               Me.Text = Title
           End If

           If (iOffset > 0) Then
               ' Text shorter than the icon is centred beside it: 16-pixel text sits at 14 + (32 -
               ' 16) / 2 = 22 and the buttons at 32 + 28 = 60.
               If lblPrompt.Height < tOffset Then
                   iconTop = whiteSpace
                   tValign = tOffset + (2 * whiteSpace)
                   ' BoundsSpecified X and Y move the control without changing the size set above.
                   lblPrompt.SetBounds(whiteSpace + iOffset, CInt(whiteSpace + ((tOffset - lblPrompt.Height) / 2)), 0, 0, Windows.Forms.BoundsSpecified.X Or Windows.Forms.BoundsSpecified.Y)
                   txtPrompt.SetBounds(lblPrompt.Left, lblPrompt.Top, lblPrompt.Width, lblPrompt.Height)
                   txtPromptS.SetBounds(lblPrompt.Left, lblPrompt.Top, lblPrompt.Width, lblPrompt.Height)
               Else
                   ' Otherwise the icon is centred on the text: 100-pixel text puts it at (100 -
                   ' 32) / 2 + 14 = 48 and the buttons at 128.
                   iconTop = CInt(((viewPortHeight - tOffset) / 2) + whiteSpace)
                   tValign = viewPortHeight + (2 * whiteSpace)
                   lblPrompt.SetBounds(whiteSpace + iOffset, whiteSpace, 0, 0, Windows.Forms.BoundsSpecified.X Or Windows.Forms.BoundsSpecified.Y)
                   txtPrompt.SetBounds(lblPrompt.Left, lblPrompt.Top, lblPrompt.Width, lblPrompt.Height)
                   txtPromptS.SetBounds(lblPrompt.Left, lblPrompt.Top, lblPrompt.Width, lblPrompt.Height)
               End If
           Else
               lblPrompt.SetBounds(whiteSpace, whiteSpace, 0, 0, Windows.Forms.BoundsSpecified.X Or Windows.Forms.BoundsSpecified.Y)
               txtPrompt.SetBounds(lblPrompt.Left, lblPrompt.Top, lblPrompt.Width, lblPrompt.Height)
               txtPromptS.SetBounds(lblPrompt.Left, lblPrompt.Top, lblPrompt.Width, lblPrompt.Height)
               tValign = viewPortHeight + (2 * whiteSpace)
           End If

           If showDNDisplay Then
               ' The check box lines up with the button row when there are several buttons,
               ' otherwise with the prompt, and pushes the buttons down two margins.
               chkDontDisplay.SetBounds(If(ctlsNum > 1, btnRowLeft, lblPrompt.Left), tValign, 0, 0, Windows.Forms.BoundsSpecified.X Or Windows.Forms.BoundsSpecified.Y)
               tValign = tValign + (2 * whiteSpace)
           End If

           ' Each placed button sits at its position times one button width plus gap from the
           ' row's left edge; position 2 with a left edge of 99 gives 190.
           If yesPos > 0 Then
               cmdYes.SetBounds(btnRowLeft + ((yesPos - 1) * (btnWidth + btnSpace)), tValign, btnWidth, btnHeight)
           End If

           If noPos > 0 Then
               cmdNo.SetBounds(btnRowLeft + ((noPos - 1) * (btnWidth + btnSpace)), tValign, btnWidth, btnHeight)
           End If

           If cancelPos > 0 Then
               cmdCancel.SetBounds(btnRowLeft + ((cancelPos - 1) * (btnWidth + btnSpace)), tValign, btnWidth, btnHeight)
           End If

           If mHelpPos > 0 Then
               cmdHelp.SetBounds(btnRowLeft + ((mHelpPos - 1) * (btnWidth + btnSpace)), tValign, btnWidth, btnHeight)
           End If

           ' Saves the style again so Paint and Activated see any icon bit added above.
           mButtons = Buttons

           lblPrompt.Visible = False
           txtPromptS.Visible = False
           txtPrompt.Visible = False

           ' Only prompts whose icon bits mask to &H20, such as the Question icon, use lblPrompt;
           ' the others use a text box, the clipped one when the text was cut at 400.
           If (Buttons And &H30&) = &H20& Then '2002
               lblPrompt.Visible = True
           ElseIf ShowReport Then
               txtPromptS.Visible = True
           Else
               txtPrompt.Visible = True
           End If

           ' The icon is drawn only when room was left for it.
           If iOffset > 0 Then ShowIco = True

       End Sub
	
       ''' <summary>
       ''' Enter in the prompt text box moves focus to the default button named in mDefaultButton;
       ''' it does not press it.
       ''' </summary>
       Private Sub txtPrompt_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtPrompt.KeyPress
           Dim KeyAscii As Integer = AscW(eventArgs.KeyChar)
           On Error Resume Next
           If KeyAscii = 13 Then
               Select Case mDefaultButton
                   Case "cmdHelp" : cmdHelp.Select()
                   Case "cmdYes" : cmdYes.Select()
                   Case "cmdNo" : cmdNo.Select()
                   Case "cmdCancel" : cmdCancel.Select()
               End Select
           End If

           ' The key is passed on unchanged and marked handled only when its code is 0.
           eventArgs.KeyChar = ChrW(KeyAscii)
           If KeyAscii = 0 Then
               eventArgs.Handled = True
           End If
       End Sub
	
       ''' <summary>
       ''' Same Enter handling as txtPrompt, for the text box used when the prompt was clipped.
       ''' </summary>
       Private Sub txtPromptS_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtPromptS.KeyPress
           Dim KeyAscii As Integer = AscW(eventArgs.KeyChar)
           On Error Resume Next
           If KeyAscii = 13 Then
               Select Case mDefaultButton
                   Case "cmdHelp" : cmdHelp.Select()
                   Case "cmdYes" : cmdYes.Select()
                   Case "cmdNo" : cmdNo.Select()
                   Case "cmdCancel" : cmdCancel.Select()
               End Select
           End If
           eventArgs.KeyChar = ChrW(KeyAscii)
           If KeyAscii = 0 Then
               eventArgs.Handled = True
           End If
       End Sub
   End Class
