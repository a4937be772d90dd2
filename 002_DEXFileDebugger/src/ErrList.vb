''' <summary>
''' The errors the schema test found, bound to the error grid.
''' </summary>
Public Class ErrList
    Inherits System.ComponentModel.BindingList(Of StoreDEX.DSDexSchema.DexSchemaError)
End Class
