Imports Solrato.Data.ControlDataManagement
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.Control.ApplicationManagement.Mdl

''' <summary>
''' The Run class contains all information that is relevant for an Immobilization wizard system run.
''' <P>This class is static and has no dynamic instances.</P>
''' </summary>
Friend Class Run

    Private Shared _cycles As New ArrayList
    Private Shared _useChip As Chip
    Private Shared _mdlMethod As MDLMethod

    ''' <summary>
    ''' Provides a service that gives access to the <see cref="Cycle"/>s 
    ''' steps included in this run.
    ''' </summary>
    ''' <param name="index">The index of the cycle to get or set. Note: the first cycle has index 1.</param>
    Public Shared Property Cycle(ByVal index As Integer) As Cycle
        Get
            ' Cycles are numbered from 1, so the index is shifted to the zero-based list. An
            ' index outside 1 to CycleCount throws.
            Return CType(_cycles(index - 1), Cycle)
        End Get
        Set(ByVal value As Cycle)
            ' Replacing a cycle here does not update its CycleNumber, unlike AddCycle.
            _cycles(index - 1) = value
        End Set
    End Property

    ''' <summary>
    ''' Get the number of cycles defined for this run.
    ''' </summary>
    ''' <value>The number of cycles</value>
    Public Shared ReadOnly Property CycleCount() As Integer
        Get
            Return _cycles.Count
        End Get
    End Property


    ''' <summary>
    ''' Provides a service that gives access to the <see cref="Chip"/> object 
    ''' to be used in this run.
    ''' </summary>
    Public Shared Property UseChip() As Chip
        Get
            Return _useChip
        End Get
        Set(ByVal value As Chip)
            _useChip = value
        End Set
    End Property

    Public Shared ReadOnly Property MDLMethod() As MDLMethod
        Get
            ' Nothing until Clear or PrepareMethod has run.
            Return _mdlMethod
        End Get
    End Property


    ''' <summary>
    ''' Clears (removes content from) the run object.
    ''' </summary>
    Public Shared Sub Clear()
        _cycles.Clear()
        ' A fresh MDL method is created so a cleared run never keeps a method built from
        ' earlier cycles.
        _mdlMethod = WizardService_gb.CreateMDLMethod()
    End Sub

    ''' <summary>
    ''' Adds a new cycle to the run.
    ''' </summary>
    ''' <param name="newCycle">A reference to a <see cref="Cycle"/> object
    ''' that should be added to the run.</param>
    ''' <remarks>After adding the cycle to the run the newCycle.CycleNumber 
    ''' property is updated to reflect its position in the array.
    ''' </remarks>
    Public Shared Sub AddCycle(ByVal newCycle As Cycle)
        _cycles.Add(newCycle)
        ' Set after the Add, so the first cycle gets 1 and CycleNumber matches the index used
        ' by Cycle.
        newCycle.CycleNumber = _cycles.Count
    End Sub

    Public Shared Sub PrepareMethod()
        ' The method is replaced before the cycles add their sub methods. Cycles are processed
        ' in run order, using whatever chip UseChip holds at this point.
        _mdlMethod = WizardService_gb.CreateMDLMethod()

        For Each cycle As Cycle In _cycles
            cycle.CreateMDLSubMethod(_useChip)
        Next
    End Sub

    Public Shared Function IsAimForTargetLevelUsed() As Boolean
        For Each cycle As Cycle In _cycles
            If cycle.Procedure = ImmobilizationProcedure.TargetLevel Then
                Return True
            End If
        Next

        Return False
    End Function


    ''' <summary>
    ''' Verify the running methods associated with the Immobilization procedures.
    ''' </summary>
    ''' <param name="parentForm">A reference to the parent form</param>
    ''' <returns>Boolean true if everything verified false if not</returns>
    Public Shared Function VerifyMethods(ByVal parentForm As System.Windows.Forms.Form) As Boolean
        Dim ok As Boolean = True
        Dim msg As String = Nothing

        Dim verificationCommand As CommandBase = Nothing
        ' Every cycle is checked without stopping at the first failure, and each failing cycle
        ' shows its own message. The result is False if any cycle failed.
        For Each cycle As Immobilization.Cycle In _cycles
            If Not cycle.UseMethod.VerifyMethod(verificationCommand, msg) Then
                ControlSoftware.MessageBox(parentForm, _
                                           "Verification of method '" & cycle.MethodName & "' failed for flow cell: " & CStr(cycle.FlowCell) & _
                                           ControlChars.Lf & msg, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ok = False
            End If
        Next
        Return ok
    End Function


End Class
