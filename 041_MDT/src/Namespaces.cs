// Namespaces that files of this part import but that hold nothing they use: namespaces of other
// versions of this product or of libraries this cut does not contain (ADODB is the COM data
// access library). Each is declared empty, so the imports resolve; an empty declaration emits no
// type and so adds no namespace to the assembly (a namespace named std in particular would clash
// with the Visual Basic callers' "Imports Std = System").
namespace ADODB { }
namespace Common.Constants { }
namespace Common.ExceptionManagement { }
namespace Common.Math { }
namespace Common.Messaging { }
namespace Common.Numerics { }
namespace Common.Randomness { }
namespace Common.Utilities { }
namespace Common.Variant { }
namespace Distributions { }
namespace MDT.Entities { }
namespace MDT.Enums { }
namespace MDT.Parameters { }
namespace MDT.PRM.Logging { }
namespace MDT.RAMM { }
namespace MDT.RP { }
namespace std { }
namespace TSBase { }
