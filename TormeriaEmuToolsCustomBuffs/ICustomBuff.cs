/*
 * Defines what a custom buff exposes to its host: info, data-change and focus events, its effects,
 * a Windows Forms control and a name, plus an enum of buff kinds.
 */
using System;

using Tormeria.EmuTools.Interface;
using Tormeria.EmuTools.Interface.Addin;
using Tormeria.EmuTools.Interface.Data;
namespace Tormeria.EmuTools.CustomBuffs
{
    interface ICustomBuff
    {
        event InfoEventHandler Info;
        event EventHandler OnDataChanged;

        event EventHandler GotFocus;

        IEffects Effects { get; }
        System.Windows.Forms.Control GetControl();
        string Name { get; }
    }

    enum eBuffType
    {
        Adhoc,
        Named
    }

}
