/*
 * Imports user32 FindWindow, which returns a top-level window handle found by class name or title.
 */
using System;
using System.Runtime.InteropServices;
using NDS;

namespace LanraFen
{
   public static class User32
   {
      [DllImport("user32.dll", SetLastError = true)]
      public static extern IntPtr FindWindow(String lpClassName, String lpWindowName);
   }
}
