/*
 * Defines the base contract every model here shares: a Guid identifier, a title and a text body.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Dalraria.Privelix.Models
{
    public interface IEntity
    {
        Guid Id { get; set; }
        string Title { get; set; }

        string Text { get; set; }
    }
}
