using RnD;
using RnD.BusinessLayer.Interfaces.Factory;
using RnD.BusinessLayer.Interfaces.Model;
using RnD.Common.Exceptions;
using RnD.Model;
using System.Linq;

namespace RALSATO.Common.Operations
{
    /// <summary>
    ///     A class providing MethodCell typed operations
    /// </summary>
    public class RndvScMeCellOperations : EntityOperations
    {
        /// <summary>
        /// Gets the requested method cell.
        /// </summary>
        /// <param name="bof">Business object factory</param>
        /// <param name="entityId">Sample Id</param>
        /// <param name="PG">Pg</param>
        /// <param name="PGNODE">Pg Node</param>
        /// <param name="PA">Pa</param>
        /// <param name="PANODE">Pa Node</param>
        /// <param name="ME">Me</param>
        /// <param name="MENODE">Me Node</param>
        /// <param name="CELL">Cell</param>
        /// <returns>MethodCell</returns>
        public IMethodCell GetMethodCell(IEventAwareObjectFactory bof, decimal entityId, decimal PG, decimal PGNODE, decimal PA, decimal PANODE,
            decimal ME, decimal MENODE, decimal CELL)
        {
            // Each level takes the first match, so a missing sample, parameter group, parameter,
            // method or cell returns null.
            return ((ICustomizationObjectFactory)bof.GetCustomizationObjectFactory)
                    .AdvancedAPI.Sample.GetSample(entityId)?.ParameterGroups
                    .FirstOrDefault(x => x.ParameterGroup == PG && x.ParameterGroupNode == PGNODE)?.Parameters
                    .FirstOrDefault(x => x.Parameter == PA && x.ParameterNode == PANODE)?.Methods
                    .FirstOrDefault(x => x.Method == ME && x.MethodNode == MENODE)?.MethodCells
                    .FirstOrDefault(x => x.Cell == CELL)
                ;
        }

        /// <summary>
        ///     A method used to obtain the MethodCellHeaderDTO - used because of the incompatibility
        ///     between MethodCellHeaderDTO and MethodCellByModelKeyDTO at select time (NOTE: the select was made
        ///     lazy intentionally).
        /// </summary>
        /// <param name="bof">bof</param>
        /// <param name="entityId">Sample Id</param>
        /// <param name="PG">Pg</param>
        /// <param name="PGNODE">Pg Node</param>
        /// <param name="PA">Pa</param>
        /// <param name="PANODE">Pa Node</param>
        /// <param name="ME">Me</param>
        /// <param name="MENODE">Me Node</param>
        /// <param name="CELL">Cell</param>
        /// <returns>MethodCellHeaderDTO</returns>
        public MethodCellHeaderDTO GetMethodCellLazy(IEventAwareObjectFactory bof, decimal entityId, decimal PG, decimal PGNODE, decimal PA, decimal PANODE,
            decimal ME, decimal MENODE, decimal CELL)
        {
            // Reads the cell header straight from the sample method cells store without loading
            // the whole sample, so a missing path does not fail partway through.
            return bof.SampleMethodCells.GetMethodCell(entityId, PG, PGNODE, PA, PANODE, ME, MENODE, CELL);
        }

        /// <summary>
        ///     Assign Documents to a SampleMethodCell
        /// </summary>
        /// <param name="uow">uow</param>
        /// <param name="newMethodCell">newMethodCell</param>
        /// <param name="oldMethodCell">oldMethodCell</param>
        public void AssignDocuments(IEventAwareObjectFactory uow, MethodCellHeaderDTO newMethodCell, MethodCellHeaderDTO oldMethodCell)
        {
            // Both states are passed so the store can compare the documents on the old cell with
            // those on the new one.
            uow.SampleMethodCells.UpdateMethodCellDocuments(newMethodCell, oldMethodCell);
        }
    }
}
