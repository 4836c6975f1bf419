' Validates a user-entered ligand molecular weight against an inclusive range that the shared
' constructor reads once from the LigandMolecularWeight section of WizardDefinition_gb.
Imports Solrato.S200.Control.ApplicationManagement

Friend Class LigandMolecularWeightSupport
	Private Shared ReadOnly _minLigandMolecularWeight As Integer
	Private Shared ReadOnly _maxLigandMolecularWeight As Integer

	Private Const _LIGAND_MOLECULAR_WEIGHT_SECTION As String = "LigandMolecularWeight"
	Private Const _MIN_KEY As String = "MinLigandMolecularWeight"
	Private Const _MAX_KEY As String = "MaxLigandMolecularWeight"

	''' <summary>
	''' Succeeds only for a parsed integer within the configured limits. With limits 1000 and
	''' 500000, 1000 passes and 999 fails; on failure the output becomes -1 and the message quotes
	''' the range.
	''' </summary>
	Public Shared Function ParseAndVerifyMolecularWeight(ByVal ligandMolecularWeightText As String, ByRef ligandMolecularWeight As Integer, ByRef returnedErrorMessage As String) As Boolean
		Dim iMol As Integer
		If TryParseInteger(ligandMolecularWeightText, iMol) AndAlso iMol >= _minLigandMolecularWeight AndAlso iMol <= _maxLigandMolecularWeight Then
			ligandMolecularWeight = iMol
			Return True
		End If
		ligandMolecularWeight = -1
		returnedErrorMessage = "Invalid ligand molecular weight. Valid range " & _minLigandMolecularWeight.ToString & " - " & _maxLigandMolecularWeight.ToString &  " (integer values only)"
		Return False
	End Function

	Shared Sub New()
		_minLigandMolecularWeight = CType(WizardDefinition_gb, XmlBagCollection).GetInteger(_LIGAND_MOLECULAR_WEIGHT_SECTION, _MIN_KEY)
		_maxLigandMolecularWeight = CType(WizardDefinition_gb, XmlBagCollection).GetInteger(_LIGAND_MOLECULAR_WEIGHT_SECTION, _MAX_KEY)
	End Sub
End Class
