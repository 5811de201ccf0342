/*
 * Reports current and previous IP cost, an alternative figure and recalculation events.
 */
using System;

namespace Tormeria.EmuTools.Skills.Character
{
	interface IIPCost
	{
		event EventHandler OnRecalculateIP;

		int IPCost
		{
			get;
		}

		int OldIPCost
		{
			get;
		}

		int GetAltIP();
	}
}
