''' <summary>
''' Billing modes: bill immediately or in a batch, for the job, parent or customer.
''' </summary>
Public Enum JobBillTypes
    ImmediateForJob = 0
    BatchForParent = 1
    ImmediateForParent = 2
    BatchForJob = 3
    BatchForCustomer = 4
End Enum
