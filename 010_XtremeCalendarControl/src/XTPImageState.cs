/*
 * Image drawing states numbered 0 to 4 in declaration order. xtpImageNormal is 0, the default
 * value.
 */
using System;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
	[Guid("C0DE1850-5DA5-48E6-AA90-433DF9926E69")]
	public enum XTPImageState
	{
		xtpImageNormal,
		xtpImageDisabled,
		xtpImageHot,
		xtpImageChecked,
		xtpImagePressed,
	}
}
