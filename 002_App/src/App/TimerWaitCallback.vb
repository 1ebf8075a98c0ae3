' Callback signature receiving a pointer-sized parameter and an Integer value.
Namespace App
    Friend Delegate Sub TimerWaitCallback(lpParameter As IntPtr, TimerOrWaitFired As Integer)
End Namespace
