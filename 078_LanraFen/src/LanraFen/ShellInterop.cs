/*
 * Declares the constants, structures and shell32 import needed to send appbar messages through
 * SHAppBarMessage, the Windows call for querying and positioning the taskbar and other desktop
 * toolbars.
 */
using System;
using System.Runtime.InteropServices;

namespace LanraFen
{
   public static class ABS
   {
      public const Int32 Autohide = 0x0000001;
      public const Int32 AlwaysOnTop = 0x0000002;
   }

   public enum ABE : uint
   {
      Left = 0,
      Top = 1,
      Right = 2,
      Bottom = 3
   }

   public enum ABM : uint
   {
      New = 0x00000000,
      Remove = 0x00000001,
      QueryPos = 0x00000002,
      SetPos = 0x00000003,
      GetState = 0x00000004,
      GetTaskbarPos = 0x00000005,
      Activate = 0x00000006,
      GetAutoHideBar = 0x00000007,
      SetAutoHideBar = 0x00000008,
      WindowPosChanged = 0x00000009,
      SetState = 0x0000000a
   }

   /// <summary>
   /// Sequential layout mirrors the native APPBARDATA; cbSize must hold the structure's size before
   /// each call.
   /// </summary>
   [StructLayout(LayoutKind.Sequential)]
   public struct APPBARDATA
   {
      public UInt32 cbSize;
      public IntPtr hWnd;
      public UInt32 uCallbackMessage;
      /// <summary>
      /// Uses the ABE values, which follow the native left, top, right, bottom order.
      /// </summary>
      public ABE uEdge;
      public RECT rc;
      public Int32 lParam;
   }

   [StructLayout(LayoutKind.Sequential)]
   public struct RECT
   {
      public Int32 left, top, right, bottom;
   }

   public static class Shell32
   {
      [DllImport("shell32.dll", SetLastError = true)]
      public static extern IntPtr SHAppBarMessage(ABM dwMessage, [In] ref APPBARDATA pData);
   }
}
