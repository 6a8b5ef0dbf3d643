Option Strict On
Option Explicit On
