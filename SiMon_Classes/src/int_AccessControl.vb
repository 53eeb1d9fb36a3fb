Imports System.Net.WebSockets
