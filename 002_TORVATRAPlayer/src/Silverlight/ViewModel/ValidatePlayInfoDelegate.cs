/*
 * Signature for validating play info, given the play action, returning a boolean.
 */
using System;
using TORVATRA.Player.Data;
namespace TORVATRA.Player.Silverlight.ViewModel
{
    public delegate bool ValidatePlayInfoDelegate(IPlayInfo playInfo, Action play);
}
