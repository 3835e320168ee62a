''' <summary>
''' Ties the first NumberOfDOFs dofs of the slave node to those of the master node (1-based ids).
''' </summary>
Public Class equalDof
    Public MasterNodeId As Integer
    Public SlaveNodeId As Integer
    Public NumberOfDOFs As Integer

    Public Sub New(ByVal master As Integer, ByVal slave As Integer, ByVal nDofs As Integer)
        MasterNodeId = master
        SlaveNodeId = slave
        NumberOfDOFs = nDofs
    End Sub
End Class
