/*
 * Walks a control's children and passes each one that implements IDockableObject to
 * LayoutDockableObject, keeping the parent in a static field that every call overwrites.
 */
using System;
using System.Windows.Forms;

namespace Valdezo.Glib.Container.Layout
{
	public class DockableLayoutManager
	{
        private static Control parentControl;

        internal static void Layout(IDockableObject[] dockables)
        {
        }
      


        internal static void Layout(Control control)
        {
            parentControl = control;
            for (int i=0; i<parentControl.Controls.Count; i++)
            {
                // A child that is not an IDockableObject makes the cast throw; the catch logs it
                // and the loop goes on to the next child, and any exception from
                // LayoutDockableObject lands here too.
                try
                {
                    IDockableObject obj = (IDockableObject) parentControl.Controls[i];
                    Valdezo.Utils.Debug.MDebug.Log("Attempting to layout dockable... " + obj.ToString());
                    LayoutDockableObject(obj);
                }
                catch(Exception ex)
                {
                    Valdezo.Utils.Debug.MDebug.Log("A Control Does not Implement the Dockable Interface... " + ex.StackTrace);
                }
            }
        }

        internal static void LayoutDockableObject(IDockableObject ido)
        {          
        }   
        


	}
}
