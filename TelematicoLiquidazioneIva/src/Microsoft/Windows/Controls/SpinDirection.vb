' Two enums: one spin direction, and a flags set of allowed directions.
Namespace Microsoft.Windows.Controls
	Public Enum SpinDirection
		Increase = 0
		Decrease = 1
	End Enum

	<Flags>
	Public Enum ValidSpinDirections
		None = 0
		Increase = 1
		Decrease = 2
	End Enum
End Namespace
