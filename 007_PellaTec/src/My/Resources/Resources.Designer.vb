Option Strict On
Option Explicit On


Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("PellaTec.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        '''<summary>
        '''  Looks up a localized string similar to {appName} version: {0}
        '''Framework version: {1}
        '''</summary>
        Friend ReadOnly Property ABOUT_BOX_DETAILS() As String
            Get
                Return ResourceManager.GetString("ABOUT_BOX_DETAILS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Assay step is invalid at executing line {0}.  Assay step must be a numeric value or empty..
        '''</summary>
        Friend ReadOnly Property ASSAY_STEP_INVALID() As String
            Get
                Return ResourceManager.GetString("ASSAY_STEP_INVALID", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Assay step is not a number on line {0}..
        '''</summary>
        Friend ReadOnly Property ASSAY_STEP_NOT_NUMBER() As String
            Get
                Return ResourceManager.GetString("ASSAY_STEP_NOT_NUMBER", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The sample import table is empty..
        '''</summary>
        Friend ReadOnly Property EMPTY_SAMPLE_IMPORT_TABLE() As String
            Get
                Return ResourceManager.GetString("EMPTY_SAMPLE_IMPORT_TABLE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to No solution name is specified.
        '''</summary>
        Friend ReadOnly Property EMPTY_SOLUTION_NAME() As String
            Get
                Return ResourceManager.GetString("EMPTY_SOLUTION_NAME", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Failed reading sample info  .
        '''</summary>
        Friend ReadOnly Property FAILED_TO_READ_SAMPLE_INFO() As String
            Get
                Return ResourceManager.GetString("FAILED_TO_READ_SAMPLE_INFO", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Failed writing sample file..
        '''</summary>
        Friend ReadOnly Property FAILED_WRITE_SAMPLE_FILE() As String
            Get
                Return ResourceManager.GetString("FAILED_WRITE_SAMPLE_FILE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to File does not contain sample import data..
        '''</summary>
        Friend ReadOnly Property IMPORT_FILE_MISMATCH() As String
            Get
                Return ResourceManager.GetString("IMPORT_FILE_MISMATCH", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to For more information on how to use the help system, see the Help.
        '''</summary>
        Friend ReadOnly Property Import_help() As String
            Get
                Return ResourceManager.GetString("Import_help", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Solution name contains invalid characters on following line: {0}. Valid alphanumeric characters are A – Z a-z; valid punctuation symbols are full stop (.), underscore (_) and hyphen (-)..
        '''</summary>
        Friend ReadOnly Property INVALID_CHARACTERS() As String
            Get
                Return ResourceManager.GetString("INVALID_CHARACTERS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Invalid clipboard contents.
        '''</summary>
        Friend ReadOnly Property INVALID_CLIPBOARD() As String
            Get
                Return ResourceManager.GetString("INVALID_CLIPBOARD", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Invalid rack.
        '''</summary>
        Friend ReadOnly Property INVALID_RACK() As String
            Get
                Return ResourceManager.GetString("INVALID_RACK", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Maximum {0} characters.
        '''</summary>
        Friend ReadOnly Property INVALID_STRING_LENGTH() As String
            Get
                Return ResourceManager.GetString("INVALID_STRING_LENGTH", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to A new version of {appName} is available {0}..
        '''</summary>
        Friend ReadOnly Property NEW_VERSION_AVAILABLE() As String
            Get
                Return ResourceManager.GetString("NEW_VERSION_AVAILABLE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to No sample import information available..
        '''</summary>
        Friend ReadOnly Property NO_SAMPLE_IMPORT_INFORMATION() As String
            Get
                Return ResourceManager.GetString("NO_SAMPLE_IMPORT_INFORMATION", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The first parameter must be a valid path and filename to a sample file.
        '''Example usage:
        '''{appName} “C:\Ligninflux.txt”
        '''The parameter(s) were {1} &apos;{0}&apos;.
        '''</summary>
        Friend ReadOnly Property NO_VALID_FIRST_ARGUMENT() As String
            Get
                Return ResourceManager.GetString("NO_VALID_FIRST_ARGUMENT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to No valid path..
        '''</summary>
        Friend ReadOnly Property NO_VALID_PATH() As String
            Get
                Return ResourceManager.GetString("NO_VALID_PATH", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Assay step in use but is not determined..
        '''</summary>
        Friend ReadOnly Property NOT_USED_ASSAY_STEP() As String
            Get
                Return ResourceManager.GetString("NOT_USED_ASSAY_STEP", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Cell position is invalid at executing line {0}.  Cell positions should be numeric values ranging from 1-96 or 1-384..
        '''</summary>
        Friend ReadOnly Property NOT_VALID_POSITION() As String
            Get
                Return ResourceManager.GetString("NOT_VALID_POSITION", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Pasted data is not valid.
        '''</summary>
        Friend ReadOnly Property PASTED_DATA_NOT_VALID() As String
            Get
                Return ResourceManager.GetString("PASTED_DATA_NOT_VALID", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The same position already exits in at executing lines {0} and {1}..
        '''</summary>
        Friend ReadOnly Property POSITION_ALREADY_USED() As String
            Get
                Return ResourceManager.GetString("POSITION_ALREADY_USED", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The entered position conflicts with line {0} on the Sample tube list..
        '''</summary>
        Friend ReadOnly Property POSITION_CONFLICT() As String
            Get
                Return ResourceManager.GetString("POSITION_CONFLICT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The entered number is out of the range.
        '''</summary>
        Friend ReadOnly Property POSITION_OUT_OF_RANGE() As String
            Get
                Return ResourceManager.GetString("POSITION_OUT_OF_RANGE", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
