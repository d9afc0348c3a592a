/*
 * Declares a parameterless, int-returning delegate type for a new-selection notification event.
 */
using System.Runtime.InteropServices;

namespace SldWorks
{
	/// <summary>
	/// TypeIdentifier lets this embedded interop type match others with this identifier.
	/// </summary>
	[TypeIdentifier("83a33d31-27c5-11ce-bfd4-00400513bb57", "SldWorks.DDrawingDocEvents_NewSelectionNotifyEventHandler")]
	public delegate int DDrawingDocEvents_NewSelectionNotifyEventHandler();
}
