using System;
using System.Web.Mvc;

namespace Dalraria.Privelix.Models
{
    /// <summary>
    /// An entity with a thumbnail; Guid.Empty means it has none.
    /// </summary>
    public abstract class ImageableEntity : Entity, IImageableEntity
    {
        [HiddenInput(DisplayValue = false)]
        public Guid ThumbnailId { get; set; }
    }
}
