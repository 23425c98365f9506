' Handler signature that receives the sender and an ORASmapRowUpdatedEventArgs.
Namespace DB.Executive

    Public Delegate Sub ORASmapRowUpdatedEventHandler(ByVal sender As Object, ByVal e As ORASmapRowUpdatedEventArgs)
End Namespace
