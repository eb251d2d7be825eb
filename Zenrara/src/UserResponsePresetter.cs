/*
 * Lets a stored answer stand in for a user's reply to a message box. PresetUserResponse stores the
 * answer, and ShowWF and ShowWPF read it on every call. A matching answer is returned straight
 * away without showing anything. Any other value falls through to a real Visual Basic MsgBox or
 * WPF MessageBox.
 */
using System.Runtime.CompilerServices;
using Microsoft.VisualBasic;
using System.Windows;

namespace Zenrara
{
    internal class UserResponsePresetter
    {
        /// <summary>
        /// Being static, one preset is shared by all callers and stays in effect until
        /// PresetUserResponse replaces it.
        /// </summary>
        private static UserResponseOptions m_response;

        public static void PresetUserResponse(UserResponseOptions response)
        {
            m_response = response;
        }

        public static UserResponseOptions GetPresetUserResponse()
        {
            return m_response;
        }

        public static MsgBoxResult ShowWF(object prompt, MsgBoxStyle buttons = MsgBoxStyle.OkOnly, object title = null)
        {
            // The preset wins regardless of the buttons requested, so a Yes preset returns Yes
            // even for an OkOnly box.
            switch (m_response)
            {
                case UserResponseOptions.Cancel:
                    return MsgBoxResult.Cancel;
                case UserResponseOptions.No:
                    return MsgBoxResult.No;
                case UserResponseOptions.OK:
                    return MsgBoxResult.Ok;
                case UserResponseOptions.Yes:
                    return MsgBoxResult.Yes;
                default:
                    return Interaction.MsgBox(prompt, buttons, title);
            }
        }

        public static MessageBoxResult ShowWPF(System.Windows.Window owner, string messageBoxText, string caption, MessageBoxButton button)
        {
            // Same mapping as ShowWF but with WPF result types; owner, text and caption matter
            // only when the dialog is actually shown.
            switch (m_response)
            {
                case UserResponseOptions.Cancel:
                    return MessageBoxResult.Cancel;
                case UserResponseOptions.No:
                    return MessageBoxResult.No;
                case UserResponseOptions.OK:
                    return MessageBoxResult.OK;
                case UserResponseOptions.Yes:
                    return MessageBoxResult.Yes;
                default:
                    return System.Windows.MessageBox.Show(owner, messageBoxText, caption, button);
            }
        }
    }
}
