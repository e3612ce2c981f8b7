' Stand-in for SQL Server Management Objects (SMO): dependency discovery over the catalog's DependsOn links.

Namespace Microsoft.SqlServer.Management.Smo

    Public Enum DependencyType
        Children = 0
        Parents = 1
    End Enum

    Public Class DependencyTreeNode
        Friend ReadOnly Kids As New List(Of DependencyTreeNode)
        Friend Sibling As DependencyTreeNode
        Public ReadOnly Property Urn As Urn

        Friend Sub New(urn As Urn)
            Me.Urn = urn
        End Sub

        Public ReadOnly Property FirstChild As DependencyTreeNode
            Get
                Return Kids.FirstOrDefault()
            End Get
        End Property

        Public ReadOnly Property NextSibling As DependencyTreeNode
            Get
                Return Sibling
            End Get
        End Property

        Friend Sub AddChild(child As DependencyTreeNode)
            If Kids.Count > 0 Then Kids.Last().Sibling = child
            Kids.Add(child)
        End Sub
    End Class

    ''' <summary>Holds one node per requested object; Count is the number of distinct objects found, those included.</summary>
    Public Class DependencyTree
        Inherits DependencyTreeNode
        Public ReadOnly Property Count As Integer

        Friend Sub New(count As Integer)
            MyBase.New(Nothing)
            Me.Count = count
        End Sub
    End Class

    ''' <summary>
    ''' Empty here, where SMO's DependencyCollection is a list of DependencyCollectionNode items.
    ''' </summary>
    Public Class DependencyCollection
    End Class

    ''' <summary>
    ''' Empty here, so no scripting option can be set, where SMO's ScriptingOptions holds many
    ''' settings.
    ''' </summary>
    Public Class ScriptingOptions
    End Class

    ''' <summary>
    ''' Only dependency discovery is provided, whereas SMO's Scripter also has Script and
    ''' WalkDependencies.
    ''' </summary>
    Public Class Scripter
        Private ReadOnly Server As Server

        Public Sub New(svr As Server)
            Server = svr
        End Sub

        Public Function DiscoverDependencies(objects As SqlSmoObject(), dependencyType As DependencyType) As DependencyTree
            Return Discover(objects.Select(Function(o) o.Node), dependencyType)
        End Function

        Public Function DiscoverDependencies(urns As Urn(), dependencyType As DependencyType) As DependencyTree
            Dim all = Server.Node.Descendants().ToList()
            Return Discover(urns.Select(Function(u) If(u.Node, all.First(Function(n) String.Equals(n.UrnValue(), u.Value, StringComparison.OrdinalIgnoreCase)))), dependencyType)
        End Function

        ''' <summary>Parents follow each object's DependsOn links, Children the links pointing at it; an object already found is not expanded again.</summary>
        Private Function Discover(roots As IEnumerable(Of CatalogNode), dependencyType As DependencyType) As DependencyTree
            Dim links = (From link In Server.Node.Descendants() Where link.Kind = "DependsOn" Select Source = link.Parent, Target = link.Target() Where Target IsNot Nothing).ToList()
            Dim found As New HashSet(Of CatalogNode)
            Dim expand As Action(Of DependencyTreeNode, CatalogNode) = Sub(treeNode, node)
                                                                           Dim related = If(dependencyType = DependencyType.Parents, links.Where(Function(l) l.Source Is node).Select(Function(l) l.Target), links.Where(Function(l) l.Target Is node).Select(Function(l) l.Source))
                                                                           For Each other In related.Where(Function(n) found.Add(n)).ToList()
                                                                               Dim child As New DependencyTreeNode(other.Wrap().Urn)
                                                                               treeNode.AddChild(child)
                                                                               expand(child, other)
                                                                           Next
                                                                       End Sub
            Dim rootNodes As New List(Of DependencyTreeNode)
            For Each root In roots
                found.Add(root)
                Dim rootNode As New DependencyTreeNode(root.Wrap().Urn)
                rootNodes.Add(rootNode)
                expand(rootNode, root)
            Next
            Dim tree As New DependencyTree(found.Count)
            rootNodes.ForEach(AddressOf tree.AddChild)
            Return tree
        End Function
    End Class

End Namespace
