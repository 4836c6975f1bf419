Imports Solrato.MethodRun.Model

''' <summary>
''' A method's assay step variables in method mode, as the Method Builder sets them up and saves
''' them.
''' </summary>
Partial Public Class MethodManagerTests

    <Fact>
    Public Sub ASampleEnteredInTheMethodIsSavedAndOpenedWithIt()
        Dim classes = NewMethod()
        Dim cycle As CycleAdapter = AddCycleInAssayStep("Binding")
        Assert.False(String.IsNullOrEmpty(cycle.InsertCommand(classes("Sample"))))
        Dim table As CycleDataTableAdapter = MethodManager.Instance.FetchBlockAdapter(CStr(MethodManager.Instance.FetchAllBlocks().Item(0).Key)).GetCycleDataTableAdapter()
        Dim sample As String = CStr(table.CreateFields().Cast(Of DictionaryEntry)().First(Function(field) TypeOf field.Value Is FieldData).Key)
        table.AddRow()
        table.UpdateVariableValue(0, sample, "Sample 1")
        Dim saved As System.Xml.XmlDocument = MethodManager.Instance.SaveMethod()

        NewMethod()
        MethodManager.Instance.LoadMethod(saved)

        ' A new method's variables are entered in the method (the configured default mode), so the
        ' saved method holds the sample and opens with it, still in the method.
        table = MethodManager.Instance.FetchBlockAdapter(CStr(MethodManager.Instance.FetchAllBlocks().Item(0).Key)).GetCycleDataTableAdapter()
        Assert.False(table.IsUserDefined(sample))
        Assert.Equal("Sample 1", CStr(table.GetVariableValue(sample, 0)))
    End Sub
End Class
