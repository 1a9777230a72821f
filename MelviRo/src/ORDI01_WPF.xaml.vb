Imports System.Windows.Controls.Primitives
Imports ClsB_Base

Partial Public Class CustomerOrderWindow

    Inherits System.Windows.Window

    ''' <summary>
    ''' This field has the window's own type. WithEvents lets handlers for the window be bound
    ''' with a Handles clause on this field. Assigning a new instance moves those handlers from
    ''' the old window to the new one.
    ''' </summary>
    ''' <summary>
    ''' Friend fields are reachable from any code in the same assembly, not only from this
    ''' window. WithEvents wires each Handles clause when the field is assigned, so a field left
    ''' as Nothing raises no events to its handlers.
    ''' </summary>
    ''' <summary>
    ''' These PA fields are plain TextBoxes except the date, so their text reaches other code
    ''' without any numeric or date parsing.
    ''' </summary>





End Class
