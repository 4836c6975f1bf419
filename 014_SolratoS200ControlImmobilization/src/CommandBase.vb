Option Strict On

''' <summary>
''' Base of one immobilization command: edited in a dialog, saved to and loaded from a text
''' definition, and turned into instrument method text.
''' </summary>
Friend MustInherit Class CommandBase

    ''' <summary>
    ''' Identifies which kind of command this instance is.
    ''' </summary>
    Public MustOverride ReadOnly Property CommandType() As CommandTypes

    ''' <summary>
    ''' Show a new dialog box for editing command
    ''' </summary>
    ''' <param name="parent">Parent window (A WizardPage)</param>
    ''' <returns>True = OK, False = Cancel</returns>
    Public MustOverride Function ShowAddCommandDialogBox(ByVal parent As System.Windows.Forms.Form) As Boolean
    ''' <summary>
    ''' Same return convention as ShowAddCommandDialogBox: True for OK, False for Cancel.
    ''' </summary>
    Public MustOverride Function ShowEditCommandDialogBox(ByVal parent As System.Windows.Forms.Form) As Boolean

    ''' <summary>
    ''' Returns the command definition for storing in IFC file
    ''' </summary>
    Public MustOverride Function GetSaveDefinition() As String
    ''' <summary>
    ''' Tries to identify "definition" as the kind of command it represents, and if successful fills itself with
    ''' appropriate values and returns a reference to itself
    ''' </summary>
    ''' <param name="definition">The command definition from IFC file</param>
    ''' <returns>A command of matching type, or consider returns null</returns>
    Public MustOverride Function TryLoadFromDefinition(ByVal definition As String) As CommandBase
    ''' <summary>
    ''' Returns info for the User Interface grid (deprecated)
    ''' </summary>
    Public MustOverride Sub GetUserInterfaceDisplayFields(ByRef command As String, ByRef solution As String, _
                                    ByRef contactTime As String, ByRef flow As String)
    ''' <summary>
    ''' Returns the part of the MDL file that implements the command
    ''' </summary>
    ''' <param name="subMethod">The MDLSubMethod builder object</param>
    ''' <param name="settings">Settings of the reaction cycle</param>
    Public MustOverride Function CreateMDLMethodDefinition(ByVal subMethod As ApplicationManagement.Mdl.MDLSubMethod, _
                    ByVal settings As Cycle, ByVal commandEnvironment As CommandEnvironment) As String
    ''' <summary>
    ''' Returns True when the command passes its checks. Any error text comes back through the
    ''' ByRef parameter.
    ''' </summary>
    Public MustOverride Function Verify(ByRef returnedErrorMessage As String) As Boolean
End Class
