''' <summary>
''' Excel stand-in: what a shape is: a picture, an AutoShape, a text box or one of the Forms
''' controls.
''' </summary>
Friend Enum ShapeKind
    Picture
    AutoShape
    TextBox
    Button
    DropDown
    CheckBox
    OptionButton
    GroupBox
End Enum
