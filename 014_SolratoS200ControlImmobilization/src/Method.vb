' Holds an immobilization method as an ordered list of commands, built by parsing a text
' definition, edited through the add, insert, remove and move calls, and written back as text.
' Each definition line is offered to prototype commands in turn until one recognizes it, and
' GetSaveDefinition writes the matching one-line-per-command text, so cloning goes through that
' text. Loading requires exactly one ligand injection. VerifyMethod enforces the same rule and
' requires any single preconcentration to precede it. Methods draw themselves as list items,
' predefined ones with an icon, and sort custom first.
Imports System
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Drawing
Imports System.Xml
Imports System.Windows.Forms
Imports System.Text.RegularExpressions

''' <exclude/>
''' <remarks>
'''   Implements the Method class. This class is a list of injections that can be performed
'''   when immobilizing a ligand to the chip surface.
''' </remarks>
Friend Class Method
	Implements IEnumerable, IComparable

#Region "Private Members"

	'General
	Private _name As String = ""
	''' <summary>
	''' Separates user-created methods, which may be renamed, from predefined ones; it also decides
	''' sort order and whether the icon is drawn.
	''' </summary>
	Private _custom As Boolean = False
	Private _commands As New ArrayList
	Private Shared _solratoIcon_st As Icon
	Private Const _ITEM_X_MARGINAL As Integer = 1
	Private Const _ITEM_Y_MARGINAL As Integer = 1
	''' <summary>
	''' Prototypes used only to recognize definition lines; LoadMethodSequence tries them in this
	''' order and keeps the first command returned.
	''' </summary>
	Private Shared _supportedCommands_st As CommandBase() = {New InjectCommand, New WashCommand, New LigandInjectCommand, New MixInjectCommand, New PreConcCommand}

#End Region

#Region "Public General Constants"
	Public Const MAX_NAME_LENGTH As Integer = 30
#End Region

#Region "Public Properties"
	Public Property Name() As String
		Get
			Return _name
		End Get
		Set(ByVal Value As String)
			If Not _custom Then Throw New ImmobilizationException(ImmobilizationExceptionType.CannotRenameAPredefinedMethod)
			_name = Value
		End Set
	End Property

	Public ReadOnly Property IsCustomMethod() As Boolean
		Get
			Return _custom
		End Get
	End Property
#End Region

#Region "Shared Private Methods and Constructors"

	''' <summary>
	''' Loads the embedded S200.ico, using this class's namespace as the resource prefix, and keeps
	''' a 16x16 copy for every measure and draw call.
	''' </summary>
	Shared Sub New()
		Dim declaringType As Type = MethodBase.GetCurrentMethod.DeclaringType
		Dim strm As Stream = Assembly.GetAssembly(declaringType).GetManifestResourceStream(declaringType.Namespace & ".S200.ico")
		_solratoIcon_st = New Icon(New Icon(strm), 16, 16)
		strm.Close()
	End Sub
#End Region

#Region "Public Constructors"

	Public Sub New(ByVal name As String, ByVal custom As Boolean, ByVal definition As String)
		_name = name
		_custom = custom
		LoadMethodSequence(definition)
	End Sub

	''' <summary>
	''' A new custom method starts with one ligand injection, so it already meets the
	''' single-ligand-injection rule.
	''' </summary>
	Public Sub New(ByVal name As String)
		_name = name
		_custom = True
		_commands.Add(New LigandInjectCommand)
	End Sub

#End Region

#Region "Public Shared Methods"

	''' <summary>
	''' Height is the taller of text and icon plus a one-pixel margin top and bottom: text 13.6 high
	''' against the 16-pixel icon gives 16 + 2 = 18. The sample string has accented capitals and a
	''' descender to cover full glyph height.
	''' </summary>
	Public Shared Function MeasureItemHeight(ByVal g As Graphics, ByVal font As Font) As Integer
		Dim sizeF As SizeF = g.MeasureString("XyZÅÄÖ", font)
		If sizeF.Height > _solratoIcon_st.Height Then
			Return CInt(sizeF.Height) + (_ITEM_Y_MARGINAL * 2)
		End If
		Return _solratoIcon_st.Height + (_ITEM_Y_MARGINAL * 2)
	End Function

	''' <summary>
	''' Checks run on a trimmed copy in the order empty, characters, length, and the first failure
	''' sets the message; ' Amine 1 ' is checked as 'Amine 1' and passes.
	''' </summary>
	Public Shared Function VerifyName(ByVal name As String, ByRef returnedErrorMessage As String) As Boolean
		name = name.Trim(ControlChars.Tab, " "c)
		If name = "" Then
			returnedErrorMessage = "Missing method name"
			Return False
		End If
		' A letter first, then letters, digits, underscore or space; \x20 is the only whitespace
		' allowed, so an inner tab fails.
		Dim nameMatcher As New Regex("^[a-zA-Z][a-zA-Z0-9_\x20]*$", RegexOptions.IgnoreCase)
		If Not nameMatcher.Match(name).Success Then
			returnedErrorMessage = "Illegal character(s) in method name." & ControlChars.Lf
			returnedErrorMessage = returnedErrorMessage & "The method name may only include A-Z, a-z, 0-9, space or _ characters. The first charcter also must be A-Z or a-z."
			Return False
		End If
		If name.Length > MAX_NAME_LENGTH Then
			returnedErrorMessage = "Method name is too long. Method names may not be longer than " & MAX_NAME_LENGTH.ToString & "."
			Return False
		End If
		Return True
	End Function

#End Region

#Region "Public Methods"

	Public Overrides Function ToString() As String
		Return _name
	End Function

	''' <summary>
	''' Each command gives one LF-terminated line, the format LoadMethodSequence reads back.
	''' </summary>
	Public Function GetSaveDefinition() As String
		Dim definition As New StringBuilder
		For Each command As CommandBase In _commands
			definition.Append(command.GetSaveDefinition)
			definition.Append(ControlChars.Lf)
		Next
		Return definition.ToString
	End Function

	Public Function CreatePrintoutXML(ByVal xmlDocument As XmlDocument) As XmlNode
		Dim methodNode As XmlElement = xmlDocument.CreateElement("method")
		Dim nameNode As XmlElement = xmlDocument.CreateElement("name")
		nameNode.InnerText = _name
		methodNode.AppendChild(nameNode)

		Dim fName As String = Nothing
		Dim fSolution As String = Nothing
		Dim fTime As String = Nothing
		Dim fFlowRate As String = Nothing
		Dim att As XmlAttribute
		' The four ByRef fields are reused per command; an empty contact time or flow leaves that
		' attribute out, as with a ligand injection.
		For Each command As CommandBase In _commands
			command.GetUserInterfaceDisplayFields(fName, fSolution, fTime, fFlowRate)
			nameNode = xmlDocument.CreateElement("command")

			att = xmlDocument.CreateAttribute("name") : att.Value = fName : nameNode.Attributes.Append(att)
			att = xmlDocument.CreateAttribute("solution") : att.Value = fSolution : nameNode.Attributes.Append(att)
			If fTime.Length > 0 Then
				att = xmlDocument.CreateAttribute("contactTime") : att.Value = fTime : nameNode.Attributes.Append(att)
			End If
			If fFlowRate.Length > 0 Then
				att = xmlDocument.CreateAttribute("flowRate") : att.Value = fFlowRate : nameNode.Attributes.Append(att)
			End If
			methodNode.AppendChild(nameNode)
		Next
		Return methodNode
	End Function

	'GenerateAProgName generates a program name from the method name.
	Public Function GenerateAProgName() As String
		' Trace for '2 Amine-Run!': spaces become underscores giving '2_Amine-Run!', non-word
		' characters go giving '2_AmineRun', then the leading run of digits and underscores goes,
		' leaving 'AmineRun'. An empty result becomes 'Cycle', and the name is cut to 20
		' characters.
		Dim progName As String = _name.Replace(" "c, "_"c)
		progName = Regex.Replace(progName, "\W", "")
		progName = Regex.Replace(progName, "\A(\d+|_+)*", "")
		If progName = "" Then progName = "Cycle"
		If progName.Length > 20 Then progName = progName.Substring(0, 20)
		Return progName
	End Function

	'IsPreconcPresent checks if a preconcentration is on the agenda
	Public Function IsPreconcPresent() As Boolean
		For Each command As CommandBase In _commands
			If command.CommandType = CommandTypes.PreConcentration Then Return True
		Next
		Return False
	End Function

	''' <summary>
	''' Only InjectCommand and MixInjectCommand count as other injections; washes and
	''' preconcentrations don't, and an empty list returns True.
	''' </summary>
	Public Function ContainsOnlyLigandInjection() As Boolean
		For Each command As CommandBase In _commands
			If TypeOf command Is MixInjectCommand Then Return False
			If TypeOf command Is InjectCommand Then Return False
		Next
		Return True
	End Function

	''' <summary>
	''' Only predefined methods get the icon, so custom names start at the left edge with no margin.
	''' Whichever of text and icon is shorter is centred against the other; a disabled item uses
	''' gray text and a grayed copy of the icon.
	''' </summary>
	Public Sub DrawItem(ByVal g As Graphics, ByVal font As Font, ByVal foreColor As Color, ByVal bounds As Rectangle, ByVal enabled As Boolean)
		Dim stringSize As SizeF = g.MeasureString(Name, font)
		Dim xPos As Integer = bounds.Left
		Dim yPos As Integer = bounds.Top + _ITEM_Y_MARGINAL
		If stringSize.Height > _solratoIcon_st.Height Then
			'Adjust yPos
			yPos += CInt(((stringSize.Height - _solratoIcon_st.Height) / 2))
		End If
		If Not enabled Then
			foreColor = SystemColors.GrayText
		End If

		If Not _custom Then
			xPos += _ITEM_X_MARGINAL
			If enabled Then
				g.DrawIcon(_solratoIcon_st, xPos, yPos)
			Else
				Using iconBitmap As Bitmap = _solratoIcon_st.ToBitmap()
					ControlPaint.DrawImageDisabled(g, iconBitmap, xPos, yPos, SystemColors.Window)
				End Using
			End If
		End If
		If Not _custom Then xPos += _solratoIcon_st.Width + _ITEM_X_MARGINAL

		yPos = bounds.Top + _ITEM_Y_MARGINAL
		If stringSize.Height < _solratoIcon_st.Height Then
			'Adjust yPos
			yPos += CInt(((_solratoIcon_st.Height - stringSize.Height) / 2))
		End If
		Dim foreBrush As New SolidBrush(foreColor)
		g.DrawString(Name, font, foreBrush, xPos, yPos)
		foreBrush.Dispose()
	End Sub

	'AddCommand adds a new command to the end of _commands.
	Public Sub AddCommand(ByVal newCommand As CommandBase)
		_commands.Add(newCommand)
	End Sub

	'InsertCommand inserts a new command in _commands.
	Public Sub InsertCommand(ByVal index As Integer, ByVal newCommand As CommandBase)
		_commands.Insert(index, newCommand)
	End Sub

	'RemoveCommand removes from _commands.
	Public Sub RemoveCommand(ByVal command As CommandBase)
		_commands.Remove(command)
	End Sub

	'MoveCommandUp moves a command in _commands one step up.
	Public Sub MoveCommandUp(ByVal command As CommandBase)
		' A command already first, or not in the list, stays where it is.
		Dim idx As Integer = _commands.IndexOf(command)
		If idx > 0 Then
			_commands.Remove(command)
			_commands.Insert(idx - 1, command)
		End If
	End Sub

	'MoveCommandDown moves a command in _commands one step down.
	Public Sub MoveCommandDown(ByVal command As CommandBase)
		Dim idx As Integer = _commands.IndexOf(command)
		If idx < _commands.Count - 1 Then
			_commands.Remove(command)
			_commands.Insert(idx + 1, command)
		End If
	End Sub

	'CloneAsCustomMethod creates a costum method with the _commands of the existing method.
	Public Function CloneAsCustomMethod() As Method
		' The copy is rebuilt by parsing this method's saved text, so it carries only what
		' GetSaveDefinition writes.
		Return New Method(Name, True, GetSaveDefinition)
	End Function

	'VerifyMethod is designed to verify the correctness of a method.
	'A method is correct when:
	'1. it contains just one ligand injection.
	'2. a preconcentration should placed before the ligand injection.
	'The indexes of ligand injection and preconcentration are given a value,
	'where they are found in the sequence of commands. Index are -1 if
	'ligand injection or preconcentration are missing.
	'A method with two ligand injections is corrected by removing
	'the second ligand injection from the _commands.
	'A new ligand injection is added as last commands to a method with
	'no ligand injection.
	Public Function VerifyMethod(ByRef offendingCommand As CommandBase, ByRef returnedErrorMessage As String) As Boolean
		' Both indexes stay -1 until the command is seen; cix counts every command, so they are
		' positions in _commands.
		Dim indexOfLigandInject As Integer = -1
		Dim indexOfPreConc As Integer = -1
		Dim cix As Integer = 0
		offendingCommand = Nothing
		Dim command As CommandBase
		For Each command In _commands
			If TypeOf (command) Is LigandInjectCommand Then
				' Duplicate checks run before the command's own Verify. After removing the second
				' ligand injection the method returns at once, so the loop never continues over
				' the changed list; the caller must verify again, and offendingCommand stays
				' Nothing here.
				If indexOfLigandInject >= 0 Then
					returnedErrorMessage = "The method '" & _name & "' contained more than one ligand injection." & ControlChars.Lf & "The second ligand injection has automatically been removed."
					_commands.Remove(command)
					Return False
				End If
				indexOfLigandInject = cix
			ElseIf TypeOf (command) Is PreConcCommand Then
				If indexOfPreConc >= 0 Then
					returnedErrorMessage = "The method '" & _name & "' contains more than one preconcentration command." & ControlChars.Lf & "Remove the extra preconcentration command."
					offendingCommand = command
					Return False
				End If
				indexOfPreConc = cix
			End If
			If Not command.Verify(returnedErrorMessage) Then
				offendingCommand = command
				Return False
			End If
			cix += 1
		Next
		' A missing ligand injection is appended, still returning False. Order test: Wash,
		' LigandInject, PreConc gives indexes 1 and 2, and 2 > 1 flags the preconcentration; with
		' no preconcentration -1 never exceeds the ligand index.
		If indexOfLigandInject = -1 Then
			returnedErrorMessage = "The method '" & _name & "' contained no ligand injection. " & ControlChars.Lf & "A ligand injection has automatically been added as the last command."
			command = New LigandInjectCommand
			_commands.Add(command)
			offendingCommand = command
			Return False
		ElseIf indexOfPreConc > indexOfLigandInject Then
			returnedErrorMessage = "The preconcentration must be placed before the ligand injection in the method '" & _name & "'."
			offendingCommand = CType(_commands(indexOfPreConc), CommandBase)
			Return False
		End If
		Return True
	End Function

#End Region

#Region "Private Methods"

	'LoadMethodSequence splits a string containing the definition in its lines.
	'The lines are transformed to commands, either supported commands or a costum
	'method. The method definition is loaded and verified.
	Private Sub LoadMethodSequence(ByVal definition As String)
		' Splitting on CR and LF turns each CRLF into a line plus an empty one, which the blank
		' test skips; lines starting with ! or ; are comments. Unlike VerifyMethod, loading throws
		' instead of repairing an unknown line, a second ligand injection or a missing one.
		Dim lines() As String = definition.Split(ControlChars.Lf, ControlChars.Cr)
		Dim command As CommandBase = Nothing
		Dim includesLigandInject As Boolean = False
		For Each line As String In lines
			line = line.Trim
			If line = "" OrElse line.StartsWith("!") OrElse line.StartsWith(";") Then Continue For
			For Each theCommand As CommandBase In _supportedCommands_st
				command = theCommand.TryLoadFromDefinition(line)
				If Not command Is Nothing Then Exit For
			Next
			If command Is Nothing Then Throw New ImmobilizationException(ImmobilizationExceptionType.InvalidImmobilizationMethodCommand, New String() {"Method=" & _name, line})
			If TypeOf (command) Is LigandInjectCommand Then
				If includesLigandInject Then Throw New ImmobilizationException(ImmobilizationExceptionType.MultipleLigandInjectionsAreNotAllowedInMethod, "Method=" & _name)
				includesLigandInject = True
			End If

			_commands.Add(command)
		Next
		If Not includesLigandInject Then Throw New ImmobilizationException(ImmobilizationExceptionType.MissingRequiredLigandInjection, "Method=" & _name)
	End Sub

#End Region

#Region "Implementation of IEnumerable"
	Public Function GetEnumerator() As System.Collections.IEnumerator Implements IEnumerable.GetEnumerator
		Return _commands.GetEnumerator()
	End Function
#End Region

#Region "Implementation of IComparable"
	''' <summary>
	''' Custom methods come before predefined ones, then names compare ignoring case, so custom
	''' 'Zeta' precedes predefined 'Alpha'; obj must be a Method.
	''' </summary>
	Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
		Dim other As Method = CType(obj, Method)
		If _custom <> other._custom Then
			If _custom Then
				Return -1
			End If
			Return 1
		End If
		Return String.Compare(_name, other._name, True)
	End Function
#End Region

End Class
