/*
 * Extends the entity contract with an integer Order value.
 */
namespace Dalraria.Privelix.Models
{
    public interface IOrderableEntity : IEntity
    {
        int Order { get; set; }
    }
}
