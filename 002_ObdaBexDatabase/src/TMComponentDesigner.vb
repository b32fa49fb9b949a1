Imports System.ComponentModel.Design

''' <summary>
''' Design-time designer of TransactionManager; the verb that opens frmTransactionManagerProperty
''' is added by TransactionManager itself when a control is selected.
''' </summary>
Public Class TMComponentDesigner
    Inherits ComponentDesigner
End Class
