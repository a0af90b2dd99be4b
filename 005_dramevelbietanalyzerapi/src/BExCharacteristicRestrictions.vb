''' <summary>The characteristic restrictions of an exception.</summary>
Public Class BExCharacteristicRestrictions
    Implements IEnumerable

    Private pList As New List(Of BExCharacteristicRestriction)

    ''' <summary>
    ''' Restrictions are appended without checking Iobjnm, so a characteristic can appear more than
    ''' once.
    ''' </summary>
    Public Function NewCharRestriction(ByVal iIobjnm As String, ByVal iOperator As BExCharacteristicRestriction.BExChaRestrictionOperator, ByVal iValueExt As String) As BExCharacteristicRestriction
        Dim lRestriction As New BExCharacteristicRestriction
        lRestriction.Iobjnm = iIobjnm
        lRestriction.Operator = iOperator
        lRestriction.ValueExt = iValueExt
        pList.Add(lRestriction)
        Return lRestriction
    End Function

    Public Sub DeleteCharRestriction(ByVal iRestriction As BExCharacteristicRestriction)
        ' Removes by reference; a restriction not in the list is ignored.
        pList.Remove(iRestriction)
    End Sub

    Public Function Contains(ByVal iIobjnm As String) As Boolean
        Return pList.Any(Function(r) r.Iobjnm = iIobjnm)
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        ' Enumerates a copy, so DeleteCharRestriction can be called inside a For Each over this
        ' collection.
        Return pList.ToList.GetEnumerator()
    End Function

End Class
