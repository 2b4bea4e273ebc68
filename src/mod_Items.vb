' Manages lists of map items in dynamic arrays that keep slot 0 unused, so items occupy 1 to
' UBound and UBound equals the item count. Items_Init empties a list down to that slot, Items_Add
' appends, and the lookup, copy and compare routines loop from 1. Every routine runs under On
' Error Resume Next, so an undimensioned array or a missing name is passed over instead of raised.
Option Strict Off
Option Explicit On 
Module mod_Items

    Public Sub Items_Copy(ByRef p_arrQuelle() As MAPITEM_TYPE, ByRef p_arrZiel() As MAPITEM_TYPE)
        On Error Resume Next
        Dim intA As Integer

        ' Slot 0 of the target is not copied, since it is the unused slot.
        ReDim p_arrZiel((UBound(p_arrQuelle)))
        For intA = 1 To UBound(p_arrQuelle)
            p_arrZiel(intA) = p_arrQuelle(intA)
        Next

    End Sub
    Public Function Items_Same(ByRef p_arr1() As MAPITEM_TYPE, ByRef p_arr2() As MAPITEM_TYPE) As Boolean
        On Error Resume Next
        Dim intA As Integer
        Dim boolReturn As Boolean

        boolReturn = True

        ' Lists of different length differ at once. Otherwise names are compared position by
        ' position, so the same items in another order count as different, and only ItemName is
        ' checked.
        If Items_Count(p_arr1) <> Items_Count(p_arr2) Then
            Items_Same = False
            Exit Function
        End If

        For intA = 1 To UBound(p_arr1)
            If p_arr1(intA).ItemName <> p_arr2(intA).ItemName Then
                boolReturn = False
                Exit For
            End If
        Next

        Items_Same = boolReturn

    End Function

    Public Function Item_Index(ByRef p_arr() As MAPITEM_TYPE, ByRef p_strName As String) As Integer
        On Error Resume Next
        Dim intA As Integer
        Dim intReturn As Integer


        intReturn = -1

        For intA = 1 To UBound(p_arr)
            If UCase(p_arr(intA).ItemName) = UCase(p_strName) Then
                intReturn = intA
                Exit For
            End If
        Next

        Item_Index = intReturn

    End Function
    Public Function Item_GetName(ByRef p_arr() As MAPITEM_TYPE, ByRef p_strName As String) As MAPITEM_TYPE
        On Error Resume Next

        ' A missing name gives index -1. The failing access is skipped, so an empty item is
        ' returned.
        Item_GetName = p_arr(Item_Index(p_arr, p_strName))

    End Function

    Public Sub Items_Add(ByRef p_arr() As MAPITEM_TYPE, ByRef p_dblLatitude As Double, ByRef p_dblLongitude As Double, ByRef p_strName As String, ByRef p_udtType As UEType, Optional ByRef p_dblHeading As Double = 0, Optional ByRef p_dblSpeed As Double = 0, Optional ByRef p_dblAltitude As Double = 0, Optional ByRef p_strAircraft As String = "", Optional ByRef p_strNaehe As String = "")
        On Error Resume Next
        Dim intCurrent As Integer

        intCurrent = UBound(p_arr) + 1
        ReDim Preserve p_arr(intCurrent)

        With p_arr(intCurrent)

            .Latitude = p_dblLatitude
            .Longitude = p_dblLongitude
            .ItemName = p_strName
            .ItemType = p_udtType
            .Heading = p_dblHeading
            .Speed = p_dblSpeed
            .Altitude = p_dblAltitude
            .Aircraft = p_strAircraft
            .Naehe = p_strNaehe

        End With

    End Sub

    Public Sub Items_Init(ByRef p_arr() As MAPITEM_TYPE, Optional ByRef p_intSecond As Short = 0)
        On Error Resume Next

        ReDim p_arr(0)

    End Sub

    Public Sub Items_Init(ByRef p_arr(,) As MAPITEM_TYPE, ByRef p_intSecond As Short)
        On Error Resume Next

        ' The first dimension is sized by p_intSecond, and the second holds only the unused slot.
        ReDim p_arr(p_intSecond, 0)

    End Sub

    Public Function Items_Count(ByRef p_arr() As MAPITEM_TYPE) As Integer
        On Error Resume Next
        Dim intReturn As Integer

        intReturn = 0

        ' If the array was never dimensioned, UBound fails and the 0 set above stays.
        intReturn = UBound(p_arr)

        Return intReturn

    End Function

End Module
