Imports System
Imports System.Collections
Imports Microsoft.VisualBasic

''' <summary>
''' Typed list of BITSJob items kept in the CollectionBase inner list; Add puts new items at the
''' front, while Append puts them at the end.
''' </summary>
<Serializable()> _
Public Class BITSJobCollection
    Inherits CollectionBase

    Default Public Property Item(ByVal index As Integer) As BITSJob
        Get
            Return CType(Me.List.Item(index), BITSJob)
        End Get
        Set(ByVal Value As BITSJob)
            Me.List.Item(index) = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Copying goes through AddRange, which uses Add, so the new collection holds the source items
    ''' in reverse order.
    ''' </summary>
    Public Sub New(ByVal value As BITSJobCollection)
        MyBase.new()
        Me.AddRange(value)
    End Sub

    Public Sub New(ByVal value() As BITSJob)
        MyBase.new()
        Me.AddRange(value)
    End Sub

    ''' <summary>
    ''' Always inserts at index 0 and returns 0, so the newest item comes first; adding A and then B
    ''' gives B, A.
    ''' </summary>
    Public Overloads Function Add(ByVal value As BITSJob) As Integer
        Me.List.Insert(0,value)
        Return 0
    End Function

    ''' <summary>
    ''' Keeps insertion order and returns the index the inner list reports for the new item.
    ''' </summary>
    Public Overloads Function Append(ByVal value As BITSJob) As Integer
        Return Me.List.Add(value)
    End Function

    Public Sub AddRange( ByVal value() As BITSJob )
        Dim cnt As Integer 
        ' Each element is inserted at the front, so copying A, B, C leaves C, B, A at the head of
        ' this collection.
        For cnt = 0 to value.Length-1
            Me.Add(value(cnt))
        Next
    End Sub

    Public Sub AddRange( ByVal value As BITSJobCollection )
        Dim cnt As Integer
        For cnt = 0 to value.Count-1
            Me.Add(value(cnt))
        Next
    End Sub

    Public Function Contains(ByVal value As BITSJob) As Boolean
        Return Me.List.Contains(value)
    End Function

    Public Sub CopyTo(ByVal array() As BITSJob, ByVal index As Integer)
        Me.List.CopyTo(array, index)
    End Sub

    Public Function IndexOf(ByVal value As BITSJob) As Integer
        Return Me.List.IndexOf(value)
    End Function

    Public Sub Insert(ByVal index As Integer, ByVal value As BITSJob)
        Me.List.Insert(index, value)
    End Sub

    ''' <summary>
    ''' For Each loops over this collection use this typed enumerator.
    ''' </summary>
    Public Function GetEnumerator() As BITSJobEnumerator
        Return New BITSJobEnumerator(Me)
    End Function

    Public Sub Remove(ByVal value As BITSJob)
        Me.List.Remove(value)
    End Sub

End Class

Public Class BITSJobEnumerator
    Implements IEnumerator

    ''' <summary>
    ''' Wraps the inner list's own enumerator, so a change to that list during iteration reaches
    ''' this wrapper.
    ''' </summary>
    Dim baseEnumerator As IEnumerator

    Public Sub New(ByVal mappings As BITSJobCollection)
        Me.baseEnumerator = CType(mappings, IEnumerable).GetEnumerator
    End Sub

    Public ReadOnly Property Current As BITSJob
        Get
            Return CType(Me.baseEnumerator.Current, BITSJob)
        End Get
    End Property

    Private ReadOnly Property IEnumerator_Current As Object Implements System.Collections.IEnumerator.Current
        Get
            Return Me.baseEnumerator.Current
        End Get
    End Property

    ''' <summary>
    ''' Any exception from the wrapped enumerator, such as the one raised after the list changes
    ''' mid-loop, becomes False and quietly ends the iteration.
    ''' </summary>
    Public Function MoveNext As Boolean
        Try
            Return Me.baseEnumerator.MoveNext
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Unlike MoveNext above, the interface version lets exceptions through.
    ''' </summary>
    Public Function IEnumerator_MoveNext As Boolean Implements System.Collections.IEnumerator.MoveNext
        Return Me.baseEnumerator.MoveNext
    End Function

    Public Sub Reset
        Me.baseEnumerator.Reset
    End Sub

    Public Sub IEnumerator_Reset Implements System.Collections.IEnumerator.Reset
        Me.baseEnumerator.Reset
    End Sub

End Class
