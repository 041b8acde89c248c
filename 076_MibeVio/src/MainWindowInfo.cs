/*
 * Holds window information for the main window through the IWindowInfo interface, with every
 * member written as an explicit interface implementation. Handle is the only member that answers:
 * it returns 0. Every other property getter, setter and method throws NotImplementedException.
 */
using System;
using CallaRo;

namespace MibeVio
{
    /// <summary>
    /// Members can be reached only through an IWindowInfo reference, because each one is an
    /// explicit interface implementation.
    /// </summary>
    public class MainWindowInfo : IWindowInfo
    {
        void IWindowInfo.Close()
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Always 0, whatever the state of the window.
        /// </summary>
        int IWindowInfo.Handle
        {
            get { return 0; }
        }

        int IWindowInfo.Height
        {
            get { throw new NotImplementedException(); }
        }

        bool IWindowInfo.IsFormClosed
        {
            get { throw new NotImplementedException(); }
        }

        int IWindowInfo.Left
        {
            get { throw new NotImplementedException(); }
        }

        void IWindowInfo.MoveIt(int nLeft, int nTop, int nWidth, int nHeight)
        {
            throw new NotImplementedException();
        }

        void IWindowInfo.Refresh()
        {
            throw new NotImplementedException();
        }

        int IWindowInfo.ScaleHeight
        {
            get { throw new NotImplementedException(); }
        }

        int IWindowInfo.ScaleLeft
        {
            get { throw new NotImplementedException(); }
        }

        int IWindowInfo.ScaleTop
        {
            get { throw new NotImplementedException(); }
        }

        int IWindowInfo.ScaleWidth
        {
            get { throw new NotImplementedException(); }
        }

        int IWindowInfo.Top
        {
            get { throw new NotImplementedException(); }
        }

        int IWindowInfo.Width
        {
            get { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Both the getter and the setter throw, so neither reading nor assigning the ID is
        /// possible.
        /// </summary>
        short IWindowInfo.WindowID
        {
            get { throw new NotImplementedException(); }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Both the getter and the setter throw, the same as WindowID.
        /// </summary>
        short IWindowInfo.WindowState
        {
            get { throw new NotImplementedException(); }
            set { throw new NotImplementedException(); }
        }
    }
}
