// Stand-in for Microsoft.WindowsAPICodePack.Taskbar (progress bar and overlay icon on the
// program's Windows 7 taskbar button). This stand-in has no binding to a Windows taskbar, so no
// platform is supported: IsPlatformSupported is False and the Instance cannot be had.
using System;
using System.Drawing;

namespace Microsoft.WindowsAPICodePack.Taskbar
{
    public enum TaskbarProgressBarState { NoProgress = 0, Indeterminate = 1, Normal = 2, Error = 4, Paused = 8 }

    public class TaskbarManager
    {
        TaskbarManager() { }

        public static bool IsPlatformSupported => false;

        public static TaskbarManager Instance => throw new PlatformNotSupportedException("No Windows taskbar is available.");

        public void SetProgressValue(int currentValue, int maximumValue) { }
        public void SetProgressState(TaskbarProgressBarState state) { }
        public void SetOverlayIcon(Icon icon, string accessibilityText) { }
    }
}
