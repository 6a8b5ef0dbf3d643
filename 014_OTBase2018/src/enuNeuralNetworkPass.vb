Imports System.Runtime.InteropServices

''' <summary>
''' now enumerates the phases of executing a
''' Neural Network Simulation
'''
''' How to deal with the cycle once it has been trained?
''' Runs through the cycle periodically on the latest data
''' and trades real money?
'''
''' For now we must provide three modes
''' 1)  run on a known set of input data (cannot control
'''      this as user expects to use latest known data)
''' 2)  interpret bars/symbol/strategy - user cannot easily
'''      care about this for now
''' 3)  training sessions -
'''     start with the first N bars (parameter) and increment
'''     one bar to build the input/output sets and traing
'''     the NN simulation per symbol
''' </summary>
<Guid("4ED53164-2704-4BBF-BA0C-BD010151A86F")> _
Public Enum enuNeuralNetworkPass
    ''' <summary>
    ''' Values are explicit, 0 to 5, and the three collect-data phases take the consecutive values 1
    ''' to 3.
    ''' </summary>
    enuAnalyze = 0
    enuCollectDataInitialize = 1
    enuCollectData = 2
    enuCollectDataFinalize = 3
    ''' <summary>
    ''' great NS is the catagorization
    '''         of data points with top performing
    '''         values (desired outputs) created
    '''         for it as the ED is run
    ''' </summary>
    enuTrain = 4
    ''' <summary>
    ''' Follows enuTrain as 5 and matches the summary's third mode of training per symbol.
    ''' </summary>
    enuTrainPerSymbol = 5
End Enum
' Enum enuNeuralNetworkPass
