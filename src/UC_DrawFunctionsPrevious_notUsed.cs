/*
 * Declares a class whose only member is an empty public constructor; nothing here uses the
 * imported AutoCAD or project namespaces.
 */
using System.Windows.Forms;

using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.Windows;

using TORTERIO;
using CBox_BASE;
using CBox_BASEGlobalTools;

namespace TORTERIO.CBox
{
    public class UC_DrawFunctionsPrevious_notUsed
    {
        /// <summary>
        /// Creating an instance sets up no state and has no side effects.
        /// </summary>
        public UC_DrawFunctionsPrevious_notUsed()
        {

        }
    }
}
