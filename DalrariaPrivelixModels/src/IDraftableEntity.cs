/*
 * Adds a draft flag to the shared entity contract.
 */
using System.ComponentModel.DataAnnotations.Schema;

namespace Dalraria.Privelix.Models
{
    public interface IDraftableEntity : IEntity
    {
        bool Draft { get; set; }
    }
}
