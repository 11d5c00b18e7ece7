Imports StarUML, System.Collections.Generic

''' <summary>
''' Construction does all the work: copies operations from realized interfaces and abstract
''' operations from direct parent classes into the class, unless they are already present.
''' </summary>
Public Class InheritedMethods
    'Adds inherited abstract methods from parent class or interface
    Private claz As IUMLClass

    Public Sub New(ByVal c As IUMLClass)
        claz = c
        inherit()
    End Sub

    Private Sub inherit()
        ' Interfaces go first, so operations copied from them are already on the class when parent
        ' operations are tested and are not added twice.
        Try
            addFromInterface()
            addFromClass()
        Catch ex As InvalidCastException
            ' A client dependency whose supplier is not an interface, or a parent that is not a
            ' class, ends the copying. Operations added before that point remain.
            Logger.Errors().Add("Make sure that all realizations and generalizations links appropirate elements")
        End Try
    End Sub

    Private Sub addFromInterface()
        Dim count As Integer = claz.GetClientDependencyCount
        For i As Integer = 0 To count - 1
            ' Every client dependency is treated as a realization of an interface.
            Dim inter As IUMLInterface = claz.GetClientDependencyAt(i).Supplier
            Dim operCount As Integer = inter.GetOperationCount()
            For j As Integer = 0 To operCount - 1
                Dim oper As IUMLOperation = inter.GetOperationAt(j)
                ' Every interface operation is candidate; from parent classes only abstract ones
                ' are.
                testAddOperation(oper)
            Next
        Next
    End Sub

    Private Sub addFromClass()
        Dim count As Integer = claz.GetGeneralizationCount
        For i As Integer = 0 To count - 1
            ' Only direct parents are read; operations further up are not copied here.
            Dim cl As IUMLClass = claz.GetGeneralizationAt(i).Parent
            Dim operCount As Integer = cl.GetOperationCount()
            For j As Integer = 0 To operCount - 1
                Dim oper As IUMLOperation = cl.GetOperationAt(j)
                If oper.IsAbstract Then
                    testAddOperation(oper)
                End If
            Next
        Next
    End Sub

    'Test whether or not to add the method to the class
    Private Sub testAddOperation(ByVal oper1 As IUMLOperation)
        Dim parentClass As IUMLClassifier = oper1.Owner
        Dim count As Integer = claz.GetOperationCount()
        For i As Integer = 0 To count - 1
            Dim oper2 As IUMLOperation = claz.GetOperationAt(i)
            If sameSignature(oper1, oper2) Then
                ' A match is on name and input types. With the same return type the operation
                ' already exists; with a different one a warning is logged and nothing is added.
                If sameRetParam(oper1, oper2) Then 'Do nothing, this method is already specified in the class and in its parents.
                    Return
                Else
                    Logger.Warnings().Add("Can't add operation " & oper1.Name & " from " & parentClass.Name _
                                          & " . " & vbCrLf & vbCrLf _
                                          & "There is already operation in " & claz.Name & " with same signature and different return type.")
                    Return
                End If
            End If
        Next
        'The method can be added if it's not overridden with a different return parameter.
        addOperation(oper1)
    End Sub

    Private Sub addOperation(ByVal orgOper As IUMLOperation)
        Dim app As StarUMLApplication = New StarUMLApplication
        Dim uf As IUMLFactory = app.UMLFactory
        Dim i As Integer
        ' The new operation copies name, visibility, concurrency and parameters; IsAbstract is not
        ' copied.
        Dim uop As IUMLOperation = uf.CreateOperation(claz)
        uop.Name = orgOper.Name
        uop.Visibility = orgOper.Visibility
        uop.Concurrency = orgOper.Concurrency

        'The abstract method can't be converted into a non abstract method
        'even if the tagged value DO regeneration is not set.
        'It might have been created on the class.

        Dim count As Integer = orgOper.GetParameterCount
        For i = 0 To count - 1
            Dim param As IUMLParameter = orgOper.GetParameterAt(i)
            Dim np As IUMLParameter = uf.CreateParameter(uop)
            np.Name = param.Name
            np.Visibility = param.Visibility
            np.TypeExpression = SharedData.retType(param)
            np.DefaultValue = param.DefaultValue
            np.DirectionKind = param.DirectionKind
        Next
    End Sub

    'Returns true if oper1 and oper2 have the same signature
    Private Function sameSignature(ByVal oper1 As IUMLOperation, ByVal oper2 As IUMLOperation) As Boolean
        If Not String.Equals(oper1.Name, oper2.Name) Then
            Return False
        End If

        If Not sameInputParam(oper1, oper2) Then
            Return False
        End If

        Return True
    End Function

    'Returns true if oper1 and oper2 have the same return parameter
    Private Function sameRetParam(ByVal oper1 As IUMLOperation, ByVal oper2 As IUMLOperation) As Boolean
        Dim retParam1 As IUMLParameter = methodRetParam(oper1)
        Dim retParam2 As IUMLParameter = methodRetParam(oper2)
        ' Two operations without a return parameter match; one with and one without do not.
        If Not (retParam1 Is Nothing Or retParam2 Is Nothing) Then
            Return String.Equals(SharedData.retType(retParam1), SharedData.retType(retParam2))
        ElseIf retParam1 Is Nothing And retParam2 Is Nothing Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Function methodRetParam(ByVal oper As IUMLOperation) As IUMLParameter
        Dim i As Integer
        Dim count As Integer = oper.GetParameterCount()
        Dim retParam As IUMLParameter = Nothing
        ' With several return parameters, the last one is used.
        For i = 0 To count - 1
            If (oper.GetParameterAt(i).DirectionKind = UMLParameterDirectionKind.pdkReturn) Then
                retParam = oper.GetParameterAt(i)
            End If
        Next
        Return retParam
    End Function

    'Returns true if oper1 and oper2 have the same input signature
    Private Function sameInputParam(ByVal oper1 As IUMLOperation, ByVal oper2 As IUMLOperation) As Boolean
        'First get their types in a list.
        'then remove the types of the return parameters (this is the order used in the method hashcode
        'Returns true if lists have both same sizes and elements
        Dim j As Integer
        ' Types are added with AddFirst in parameter order and read from Last, so input types are
        ' compared in declaration order. (int, String) does not match (String, int), and parameter
        ' names are ignored.
        Dim typesList1 As SList = createTypeList(oper1)
        Dim typesList2 As SList = createTypeList(oper2)

        Dim count1 As Integer = typesList1.Count()
        Dim count2 As Integer = typesList2.Count()
        If (count1 <> count2) Then
            Return False
        End If

        For j = 0 To count1 - 1
            Dim ty1 As String = typesList1.Last.Value
            ' Comparing empties both lists; they are built again on every call.
            typesList1.RemoveLast()
            Dim ty2 As String = typesList2.Last.Value
            typesList2.RemoveLast()
            If Not String.Equals(ty1, ty2) Then
                Return False
            End If
        Next

        Return True
    End Function

    Private Function createTypeList(ByVal oper As IUMLOperation) As SList
        Dim i As Integer
        Dim types As SList = New SList
        Dim count As Integer = oper.GetParameterCount()
        For i = 0 To count - 1
            Dim param As IUMLParameter = oper.GetParameterAt(i)
            If param.DirectionKind <> UMLParameterDirectionKind.pdkReturn Then
                types.AddFirst(SharedData.retType(param))
            End If
        Next
        Return types
    End Function

    Private Class SList
        Inherits LinkedList(Of String)
    End Class
End Class
