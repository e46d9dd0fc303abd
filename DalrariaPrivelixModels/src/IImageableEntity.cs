/*
 * Extends the entity contract with a Guid thumbnail identifier.
 */
using System;

namespace Dalraria.Privelix.Models
{
    public interface IImageableEntity : IEntity
    {
        Guid ThumbnailId { get; set; }
    }
}
