' Holds user-defined Method objects and stores them in the 'Custom Methods' bag of an
' XmlBagCollection as NumberOfMethods plus numbered NameN/MethodN pairs. BagIO is the one path
' between the list and the bag, in either direction. Change detection points _template at a
' scratch collection, writes the list into it and clears its Dirty flag, then later writes again
' and reads Dirty. CommitChanges points back at the original collection, sorts the list and writes
' it there, so StartTemporaryChangeDetection must come before IsChanged. The name helpers compare
' names ignoring case and cap them at 30 characters.
Imports System.Xml
Imports System.Text.RegularExpressions
Imports Solrato.S200.Control.ApplicationManagement

Friend Class CustomMethods
    Implements IEnumerable

    'Collection of Custom Methods
    Private _methods As New ArrayList
    ''' <summary>
    ''' Collection that BagIO reads and writes; it is swapped for a scratch collection during change
    ''' detection.
    ''' </summary>
    Private _template As XmlBagCollection
    ''' <summary>
    ''' The collection given to the constructor, which CommitChanges restores as the write target.
    ''' </summary>
    Private _originalTemplate As XmlBagCollection

    Public ReadOnly Property Methods() As ArrayList
        Get
            Return _methods
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Return _methods.Count
        End Get
    End Property

    Public Sub New(ByVal template As XmlBagCollection)
        _template = template
        _originalTemplate = template
        Call BagIO(BagIODirection.FromBag)
    End Sub

    Public Sub BagIO(ByVal direction As BagIODirection)

        Try
            Dim bag As XmlBag = _template.GetOrCreateXmlBag("Custom Methods")
            Dim m As Method
            Dim i As Integer
            Dim methodName As String
            Dim methodDefinition As String

            If direction = BagIODirection.FromBag Then

                ' The list is cleared first. If a method fails to build, the error is shown and
                ' the list keeps only the methods read before it.
                _methods.Clear()

                Dim numberOfMethods As Integer = bag.GetInteger("NumberOfMethods", 0)
                ' Indices start at 1 and stop at NumberOfMethods. NameN/MethodN entries left
                ' beyond a shorter count by an earlier write are therefore never read.
                For i = 1 To numberOfMethods

                    methodName = bag.GetString("Name" & i.ToString, "")
                    methodDefinition = bag.GetString("Method" & i.ToString, "")

                    m = New Method(methodName, True, methodDefinition)

                    _methods.Add(m)

                Next i

            Else

                bag.SetInteger("NumberOfMethods", _methods.Count)

                i = 1
                For Each m In _methods
                    bag.SetString("Name" & i.ToString, m.Name)
                    bag.SetString("Method" & i.ToString, m.GetSaveDefinition)

                    i += 1
                Next m

            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Starts detect changes mode
    ''' </summary>
    Public Sub StartTemporaryChangeDetection()
        ' Writing the current list into a fresh collection and clearing Dirty makes that
        ' collection the baseline. The original collection is not touched until CommitChanges.
        _template = New XmlBagCollection
        BagIO(BagIODirection.ToBag)
        _template.Dirty = False
    End Sub

    ''' <summary>
    ''' Returns true if contents has been changed.
    ''' This method will reset the detect changes mode.
    ''' </summary>
    ''' <remarks>
    ''' StartTemporaryChangeDetection() must first be called before calling this method.
    ''' </remarks>
    Public Function IsChanged() As Boolean
        ' Rewrites the list into whatever _template holds. Without an earlier
        ' StartTemporaryChangeDetection, this writes into the original collection and returns that
        ' collection's Dirty flag.
        BagIO(BagIODirection.ToBag)
        Return _template.Dirty
    End Function

    Public Sub CommitChanges()
        _template = _originalTemplate
        _methods.Sort()
        BagIO(BagIODirection.ToBag)
    End Sub

    Public Sub Add(ByVal newMethod As Method)

        _methods.Add(newMethod)

    End Sub

    Public Sub Remove(ByVal method As Method)

        _methods.Remove(method)

    End Sub

    ''' <summary>
    ''' Returns the name, trimmed and cut to 30 characters, when no other method uses it (ignoring
    ''' case and skipMethod). Otherwise trailing digits are stripped, and one more than the highest
    ''' number following that base in any method name is appended. The base is shortened one
    ''' character at a time until the result fits in 30 characters. For example, with 'Amine' and
    ''' 'Amine 3' present, requesting 'Amine' gives 'Amine 4'.
    ''' </summary>
    Public Function GenerateUniqueMethodName(ByVal name As String, ByVal skipMethod As Method) As String
        Dim method As Method
        Dim nameInUse As Boolean

        ' make sure name is not to long
        name = name.Trim
        If name.Length > 30 Then
            name = name.Substring(0, 30)
        End If

        ' see if requested method name is in use
        nameInUse = False
        For Each method In _methods
            ' skipMethod lets a method that is being renamed keep its own current name.
            If method IsNot skipMethod AndAlso String.Compare(name, method.Name, True) = 0 Then
                nameInUse = True
                Exit For
            End If
        Next method

        If Not nameInUse Then
            ' requested name not in use, return that
            Return name
        End If

        ' remove any trailing (earlier appended) numbers
        name = Regex.Replace(name, "\s*\d+\z", "")

        Dim lastHighestNumber As Integer = 0

        ' we have a potential name now, see if it fits!
        Dim potentialName As String

        Do
            Dim number As Integer
            ' find highest number attached to this name
            Dim namePattern As New Regex(Regex.Escape(name) & "\s*(?<number>\d+)", RegexOptions.IgnoreCase)
            lastHighestNumber = 0
            Dim nameMatch As Match

            For Each method In _methods
                nameMatch = namePattern.Match(method.Name)
                If nameMatch.Success Then
                    number = CInt(nameMatch.Groups("number").Value)
                    If number > lastHighestNumber Then
                        lastHighestNumber = number
                    End If
                End If
            Next method
            lastHighestNumber += 1

            potentialName = name + " " + lastHighestNumber.ToString()
            If potentialName.Length <= 30 Then
                Return potentialName
            End If
            name = name.Substring(0, name.Length - 1)
        Loop

    End Function

    ''' <summary>
    ''' Linear search ignoring case; returns the first match or Nothing.
    ''' </summary>
    Public Function GetMethod(ByVal name As String) As Method
        For Each m As Method In _methods
            If String.Compare(name, m.Name, True) = 0 Then
                Return m
            End If
        Next
        Return Nothing
    End Function

    Public Function CreatePrintoutXML(ByVal xmlDocument As XmlDocument) As XmlNode
        Dim customMethodsElement As XmlElement = xmlDocument.CreateElement("customMethods")

        For Each method As Method In _methods
            ' Adds one child per method, in list order, each built by the method itself.
            customMethodsElement.AppendChild(method.CreatePrintoutXML(xmlDocument))
        Next

        Return customMethodsElement
    End Function

    ''' <summary>
    ''' Create an IEnumerator for this collection which make it possible to do a foreach loop
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return _methods.GetEnumerator
    End Function

End Class
