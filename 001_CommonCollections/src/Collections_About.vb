Imports System
''' <package name="Collections">
'''
''' The Collections namespace provides many common classes in the .NET system.namespace
''' </package>
