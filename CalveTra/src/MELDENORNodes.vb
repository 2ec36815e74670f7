Imports System.ComponentModel

<LicenseProvider(GetType(Xheo.Licensing.ExtendedLicenseProvider))> Public Class MELDENORNodes
    Inherits System.Web.UI.Page
    Implements IEnumerable
    Private m_license As System.ComponentModel.License = Nothing
    Private m_col As Collection
    Private m_objLastAdded As MELDENORNode
    Public Sub New()
        MyBase.New()
        Class_Initialize_V61()
        m_license = LicenseManager.Validate(GetType(MELDENORNodes), Me)
    End Sub
    Public Sub Dispose()
        MyBase.Dispose()
        If Not Me.m_license Is Nothing Then
            Me.m_license.Dispose()
            Me.m_license = Nothing
        End If
    End Sub
    Public Function Add(ByVal objNode As MELDENORNode) As MELDENORNode
        Dim intC As Integer
        'create a new object
        Dim objnewmember As MELDENORNode
        objnewmember = New MELDENORNode

        objnewmember = objNode
        Dim strKey As String = Trim(objNode.Key)
        Dim objParent As MELDENORNode
        Dim intStop As Integer

        If strKey = "" Then
            objnewmember.Key = CStr(m_col.Count + 1)
            'after a Remove, or beside a node keyed with a number, that key may be taken
            Do While m_col.Contains(objnewmember.Key)
                objnewmember.Key = CStr(CInt(objnewmember.Key) + 1)
            Loop
        End If
        objnewmember.Index = m_col.Count + 1
        objnewmember.URLString = Replace(objnewmember.URLString, "#TV#", objnewmember.Key)
        If m_col.Count > 0 Then
            objnewmember.Root = CType(m_col.Item(1), MELDENORNode)
        End If

        If objnewmember.Relative = "" Then
            m_col.Add(objnewmember, objnewmember.Key)
        Else
            'reassign relative to be real object 
            objParent = CType(m_col.Item(objnewmember.Relative), MELDENORNode)
            objParent.Children += 1
            objnewmember.NodeDepth = objParent.NodeDepth + 1
            objnewmember.Parent = objParent
            If objParent.Children = 1 Then objParent.Child = objnewmember
            With objnewmember
                If .Relationship = MELDENORTreeMenu.UTMTRelationship.Child Then
                    If .Relative = m_objLastAdded.Relative Then
                        m_col.Add(objnewmember, .Key, , m_objLastAdded.Key)
                    ElseIf .Relative = m_objLastAdded.Key Then
                        m_col.Add(objnewmember, .Key, , m_objLastAdded.Key)
                    Else
                        'find the last node that has the same parent
                        For intStop = m_col.Count To 1 Step -1
                            If intStop <> 0 Then
                                m_objLastAdded = CType(m_col.Item(intStop), MELDENORNode)
                                If m_objLastAdded.Relative = .Relative Then Exit For
                            End If
                        Next
                        If intStop = 0 Then
                            m_objLastAdded = CType(m_col.Item(.Relative), MELDENORNode)
                        End If

                        If m_objLastAdded.Children = 0 Then
                            m_col.Add(objnewmember, .Key, , m_objLastAdded.Key)
                        ElseIf intStop = 0 Then
                            m_col.Add(objnewmember, .Key, , m_objLastAdded.Key)
                        Else
                            'need to go down follow subsequent nodes before putting node
                            intStop += 1
                            For intC = intStop To m_col.Count
                                m_objLastAdded = CType(m_col.Item(intC), MELDENORNode)
                                If m_objLastAdded.NodeDepth <= .NodeDepth Then Exit For
                            Next

                            If m_col.Count = intC - 1 Then
                                m_col.Add(objnewmember, .Key, , m_objLastAdded.Key)
                            Else
                                m_col.Add(objnewmember, .Key, m_objLastAdded.Key)
                            End If
                        End If
                    End If
                End If
            End With
        End If
        m_objLastAdded = objnewmember
        'Return the object created
        Add = objnewmember
        objnewmember = Nothing
        objParent = Nothing
        objNode = Nothing
    End Function
    Default Public ReadOnly Property Item(ByVal vntIndexKey As Object) As MELDENORNode
        Get
            'used when referencing an element in the collection
            'vntIndexKey contains either the Index or Key to the collection
            Item = CType(m_col.Item(vntIndexKey), MELDENORNode)
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            'used when retrieving the number of elements in the
            'collection
            Count = m_col.Count
        End Get
    End Property
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return m_col.GetEnumerator()
    End Function

    Public Sub Remove(ByRef vntIndexKey As String)
        'used when removing an element from the collection
        m_col.Remove(vntIndexKey)
    End Sub

    Private Sub Class_Initialize_V61()
        'creates the collection when this class is created
        m_col = New Collection
    End Sub

    Friend Sub Dispose2()
        ' need to do this to make sure all objects get cleaned up... there's still an inbalance with
        ' calling terminate on the control because the child object holds a reference for the parent
        ' object and when the parent object references the child object, it removes one from the RefCount

        Dim obj As MELDENORNode
        For Each obj In m_col
            obj.Dispose2()
        Next
        If Not m_objLastAdded Is Nothing Then m_objLastAdded.Dispose2()
        m_objLastAdded = Nothing
        m_col = Nothing
        obj = Nothing
    End Sub


End Class
