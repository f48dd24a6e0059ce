''' <summary>
''' NotNull is a separate bit; the MustBe members add it to the type bits.
''' </summary>
<Flags()> Friend Enum ControlVerificationFlags As Integer
    NotNull = 1
    ExtListBox = 2
    ExtComboBox = 4
    MustBeExtListBox = ExtListBox Or NotNull
    MustBeExtComboBox = ExtComboBox Or NotNull
    MustBeEither = ExtListBox Or ExtComboBox Or NotNull
End Enum
