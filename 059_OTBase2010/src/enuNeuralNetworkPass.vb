Imports System.Runtime.InteropServices

''' <member name="enuAnalyze">first pass in the neural network processing logic.  here , trades are found according to criteria in the attributes</member>
''' <member name="enuCollectDataInitialize">Minimal repitition would go here</member>
''' <member name="enuCollectData">Collect the prices, dates, signals, even the id of the trade (we shoud only need the index)</member>
''' <member name="enuCollectDataFinalize">Backpatchs data such as longest runup, etc.  it is meant to be a delta per symbol, adding value to the data collected from top down</member>
''' <member name="enuTrain">Now that you know all the inputs you will collect, don't waste your time on the inputs. We should use the date and price ranges, and signal direction ,etc.  to determine which trades will be extracted as doubles.</member>
<Guid("07225280-7793-4DBE-BD75-7767A77B9997")> Public Enum enuNeuralNetworkPass
''' <member name="enuAnalyze">first pass in the neural network processing logic.  here , trades are found according to criteria in the attributes</member>
  enuAnalyze
''' <member name="enuCollectDataInitialize">Minimal repitition would go here</member>
  enuCollectDataInitialize
''' <member name="enuCollectData">Collect the prices, dates, signals, even the id of the trade (we shoud only need the index)</member>
  enuCollectData
''' <member name="enuCollectDataFinalize">Backpatchs data such as longest runup, etc.  it is meant to be a delta per symbol, adding value to the data collected from top down</member>
  enuCollectDataFinalize
''' <member name="enuTrain">Now that you know all the inputs you will collect, don't waste your time on the inputs. We should use the date and price ranges, and signal direction ,etc.  to determine which trades will be extracted as doubles.</member>
  enuTrain
  ''' <summary>
  ''' Members carry no explicit values, so they number 0 to 5 in declaration order: enuAnalyze is 0
  ''' and this member is 5. Inserting a pass between existing ones renumbers every later pass, so
  ''' new passes belong at the end.
  ''' </summary>
  enuTrainPerSymbol
End Enum
