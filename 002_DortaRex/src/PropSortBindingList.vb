' Adds sorting to BindingList. A sort request sorts the underlying List(Of T) in place with
' PropSortComparer, which reads the chosen property from each item by reflection. The list then
' raises a Reset change so bound views reload, and the comparer applies the requested direction by
' negating its result.
Imports System.ComponentModel
Imports System.Reflection


' ソート機能付き
Public Class PropSortBindingList(Of T)
    Inherits BindingList(Of T)
    Private mSorted As Boolean
    Private mSortProperty As PropertyDescriptor
    Private mSortDirection As ListSortDirection

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal items As T())
        MyBase.New()
        ' A BindingList built without arguments wraps a List(Of T), so the cast succeeds and
        ' AddRange fills it without raising a change event per item.
        CType(Me.Items, List(Of T)).AddRange(items)
    End Sub

    Protected Overrides ReadOnly Property SupportsSortingCore() As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides Sub ApplySortCore(ByVal prop As PropertyDescriptor, _
                                          ByVal direction As ListSortDirection)

        Dim itemsList As List(Of T) = TryCast(Me.Items, List(Of T))
        If itemsList IsNot Nothing Then
            Dim pc As PropSortComparer(Of T) = New PropSortComparer(Of T)(prop, direction)
            itemsList.Sort(pc)
            mSorted = True
        Else
            mSorted = False
        End If

        mSortDirection = direction
        mSortProperty = prop
        ' Reset with index -1 tells listeners the whole order changed; it is raised even when the
        ' inner list was not a List(Of T) and nothing was sorted.
        OnListChanged(New ListChangedEventArgs(ListChangedType.Reset, -1))
    End Sub


End Class

Public Class PropSortComparer(Of T)
    Implements IComparer(Of T)

    Private mDirection As ListSortDirection
    Private mProperty As PropertyDescriptor

    Public Function Compare(ByVal x As T, ByVal y As T) As Integer Implements System.Collections.Generic.IComparer(Of T).Compare
        Dim ret As Integer = 0
        Dim args(0) As Object
        Dim parType(0) As Type
        Dim oX As Object = GetPropertyValue(x, mProperty.Name)
        Dim oY As Object = GetPropertyValue(y, mProperty.Name)

        parType(0) = If(oY Is Nothing, GetType(Object), oY.GetType)
        ' Uses a CompareTo overload taking the other value's runtime type (Object for Nothing). If
        ' it throws, the pair counts as equal. Without such an overload, or when the first value is
        ' Nothing, the texts are compared, Nothing as an empty text.
        Dim mi As MethodInfo = If(oX Is Nothing, Nothing, oX.GetType.GetMethod("CompareTo", parType))
        If Not mi Is Nothing Then

            Try
                args(0) = oY
                ret = CInt(mi.Invoke(oX, args))

            Catch ex As Exception
                ret = 0
            End Try

        Else
            ret = Convert.ToString(oX).CompareTo(Convert.ToString(oY))
        End If

        ' Descending order flips the sign, so 1 becomes -1 and a tie stays 0.
        If mDirection = ListSortDirection.Ascending Then
            Return ret
        Else
            Return (ret * -1)
        End If

    End Function

    Public Function GetPropertyValue(ByVal val As T, ByVal prop As String) As Object
        ' The property is looked up by name on each item's runtime type rather than on T, so
        ' derived items are read through their own property.
        Dim pi As PropertyInfo = val.GetType.GetProperty(prop)
        Return pi.GetValue(val, Nothing)
    End Function

    Public Sub New(ByVal prop As PropertyDescriptor, _
                    ByVal direction As ListSortDirection)
        MyBase.New()
        mProperty = prop
        mDirection = direction
    End Sub


End Class
