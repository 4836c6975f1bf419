''' <summary>
''' A unit of work that a worker thread runs repeatedly.
''' </summary>
''' <remarks></remarks>
Friend Delegate Sub WorkerProcedure()
