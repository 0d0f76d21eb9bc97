using System.Linq.Expressions;
using System.Data.Linq;
using System.Data.Common;
using System.Data.Linq.Mapping;
using SELVINIA.Common.Interfaces;
using SELVINIA.Helpers;
using SELVINIA.Enums;

namespace SELVINIA.Common
{
    public partial class KingDatabase : IKingDatabase
    {
    }
}
