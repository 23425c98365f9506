' Handler signature that receives the sender and an ORASmapRowUpdatingEventArgs.
Namespace DB.Executive

    Public Delegate Sub ORASmapRowUpdatingEventHandler(ByVal sender As Object, ByVal e As ORASmapRowUpdatingEventArgs)

End Namespace
