Imports Common
Imports Common.Extensions.Enums
Imports System.ComponentModel.DataAnnotations

''' <summary>
''' Enumeration that mimics the Ipopt Return Codes (ApplicationReturnStatus) found here:
''' https://github.com/coin-or/Ipopt/blob/releases/3.12.4/src/Interfaces/IpReturnCodes.h fro Ipopt version 3.12.4
''' </summary>
''' <remarks></remarks>
Public Enum IpoptReturnCodes
    ''' <summary>
    ''' An optimal solution has been found by IPOPT.
    ''' </summary>
    <Display(Name:="Solve Succeeded", Description:="The solver found a (locally) optimal point within the desired tolerances.")>
    Solve_Succeeded = 0
    ''' <summary>
    ''' An optimal solution has been found, however, the desired convergence criteria were not quite met. 
    ''' An "acceptable" point was found within the given convergence criteria. 
    ''' The difference in convergence tolerances for the "desired" and "acceptable" solutions can be specified in an IPOPT-native options file.
    ''' </summary>
    <Display(Name:="Solved to Acceptable Level", Description:="The solver did not converge to the ""desired"" tolerances, but it was able to obtain a point satisfying the ""acceptable"" tolerance level.")>
    Solved_To_Acceptable_Level = 1
    ''' <summary>
    ''' The problem formulation or the given bounds make it impossible to find a feasible point. 
    ''' NOTE: Make sure that the problem is indeed infeasible and that there is no coding or modelling mistake that makes the problem infeasible.
    ''' For more information on why a model is infeasible, turn on the IPOPT-native option "print_level" to 6, which will output violations to the
    ''' equality and inequality constraints in a summary.
    ''' </summary>
    <Display(Name:="Infeasible Problem Detected", Description:="The solver was unable to find a solution that satisfies the powerflow constraints in order to determine voltages.")>
    Infeasible_Problem_Detected = 2
    ''' <summary>
    ''' This indicates that the solver is calculating very small step sizes and is making very little progress.  
    ''' This could happen if the powerflow has been solved to the best numerical accuracy possible.
    ''' </summary>
    <Display(Name:="Search Direction Becomes Too Small", Description:="This indicates that the solver is calculating very small step sizes and is making very little progress.  This could happen if the powerflow has been solved to the best numerical accuracy possible.")>
    Search_Direction_Becomes_Too_Small = 3
    ''' <summary>
    ''' This message is printed if the max-norm of the iterates becomes larger than allowed.  
    ''' This can happen if the problem is unbounded below and the iterates are diverging.
    ''' </summary>
    <Display(Name:="Diverging Iterates", Description:="This message is printed if the max-norm of the iterates becomes larger than allowed.  This can happen if the problem is unbounded below and the iterates are diverging.")>
    Diverging_Iterates = 4
    ''' <summary>
    ''' The user call-back function ipReport() returned a 'False' value, 
    ''' in the series of function calls to Intermediate_Callback, or eval_f, or eval_g, the user has returned FALSE. 
    ''' </summary>
    <Display(Name:="User Requested Stop", Description:="This message is printed if a user call-back returned false")>
    User_Requested_Stop = 5
    ''' <summary>
    ''' This can happen in a square problem if the solver has found a feasible point and can't do any better.
    ''' </summary>
    <Display(Name:="Feasible Point Found", Description:="Occurs when the problem is ""square"" (i.e., it has as many equality constraints as free variables) and the solver found a feasible point.")>
    Feasible_Point_Found = 6
    ''' <summary>
    ''' The maximum number of iterations has been reached. 
    ''' You may try to increase the maximum number of iterations in the IPOPT-native options file: "max_iters [integer]".
    ''' </summary>
    <Display(Name:="Maximum Iterations Exceeded", Description:="The solver has exceeded the maximum allowable number of iterations.")>
    Maximum_Iterations_Exceeded = -1
    ''' <summary>
    ''' The restoration phase failed to find a (feasible) point that makes the filter line search proceed. 
    ''' This error seems to occur only when the restoration phase encounters some error different than “maximum 
    ''' number of iterations exceeded” or “locally infeasible”.
    ''' </summary>
    <Display(Name:="Restoration Failed", Description:="This indicates that the restoration phase failed to find a feasible point that was acceptable to the filter line search for the original problem. This could happen if the problem is highly degenerate, does not satisfy the constraint qualification, or if the NLP code provides incorrect derivative information.")>
    Restoration_Failed = -2
    ''' <summary>
    ''' This message is printed if the step computation fails due to errors solving linear systems and an attempt to more vigorously regularize the system is no more successful.
    ''' </summary>
    <Display(Name:="Error in Step Computation", Description:="This message is printed if the solver is unable to compute a search direction, despite several attempts to modify the iteration matrix.  Usually, the value of the regularization parameter then becomes too large.  One situation where this can happen is when values in the Hessian are invalid (NaN or Inf).")>
    Error_In_Step_Computation = -3
    ''' <summary>
    ''' The maximum CPU time has been exceeded by the IPOPT process. 
    ''' The maximum CPU time can be changed via the IPOPT-native options file: "max_cpu_time [real number]".
    ''' </summary>
    <Display(Name:="Maximum CPU Time Exceeded", Description:="This indicates that the solver has exceeded the maximum allowed number of CPU seconds.")>
    Maximum_CpuTime_Exceeded = -4
    ''' <summary>
    ''' This indicates that the problem has too few degrees of freedom.
    ''' </summary>
    <Display(Name:="Not Enough Degrees of Freedom", Description:="This indicates that the powerflow, as specified, has too few degrees of freedom.  This can happen if there are too many equality constraints, or if too many variables are fixed (the solver removes fixed variables by default)")>
    Not_Enough_Degrees_Of_Freedom = -10
    ''' <summary>
    ''' This indicates that there was an exception of some sort while solving the Ipopt problem.
    ''' </summary>
    <Display(Name:="Invalid Problem Definition", Description:="This indicates that there was an exception of some sort when building the powerflow optimization problem.  Likely there is an error in the model.")>
    Invalid_Problem_Definition = -11
    ''' <summary>
    ''' The Option string specified in an Ipopt options file contains an invalid option value.
    ''' </summary>
    <Display(Name:="Invalid Option", Description:="")>
    Invalid_Option = -12
    ''' <summary>
    ''' Occurs when the solver encounters a NaN or an infinite value in the Derivative Test. 
    ''' </summary>
    <Display(Name:="Invalid Number Detected", Description:="")>
    Invalid_Number_Detected = -13
    ''' <summary>
    ''' Something unknown went wrong.
    ''' This may happen if IPOPT throws an exception at an unexpected place.
    ''' </summary>
    <Display(Name:="Unrecoverable Exception", Description:="This indicates that Ipopt has thrown an exception that does not have an internal return code.  See the specific message for details.")>
    Unrecoverable_Exception = -100
    ''' <summary>
    ''' Any other exception. 
    ''' This may happen if some exception occurs that is not an IpoptException.
    ''' </summary>
    <Display(Name:="Non-Ipopt Exception Thrown", Description:="An unknown problem occurred while solving the powerflow.")>
    NonIpopt_Exception_Thrown = -101
    ''' <summary>
    ''' If your problem is extremely large, the memory system reserved for Ipopt is insufficient. 
    ''' Possibly the amount of swap-space your system has is not enough, which results in an allocation error. 
    ''' This can be verified by monitoring the memory consumption of Ipopt while it is running. 
    ''' It could also be that the underlying NLP code causes a bad memory allocation when requesting more memory in function eval_hess, or eval_jac_g.
    ''' </summary>
    <Display(Name:="Insufficient Memory", Description:="An error occurred while trying to allocate memory. The problem may be too large for your current memory and swap configuration.")>
    Insufficient_Memory = -102
    ''' <summary>
    ''' This return status indicates that Ipopt has encountered some private error. 
    ''' Since these are internal conditions that should not occur, contact Ipopt developers with a bug report and example file to reproduce the condition. 
    ''' </summary>
    <Display(Name:="Internal Error", Description:="An unknown internal error has occurred.")>
    Internal_Error = -199
End Enum
